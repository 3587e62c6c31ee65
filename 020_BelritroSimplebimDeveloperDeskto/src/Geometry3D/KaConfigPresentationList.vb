Namespace Geometry3D
    ''' <summary>
    ''' The presentation list picked for the mother rows of a highlighted bucket
    ''' (palette3DBase.GetPresentationListForHighlighted returns it); written from that caller,
    ''' which reads no member of it.
    ''' </summary>
    Public Class KaConfigPresentationList
    End Class
End Namespace
