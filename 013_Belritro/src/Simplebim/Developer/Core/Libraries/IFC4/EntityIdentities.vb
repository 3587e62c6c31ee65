' Specializes the generic EntityIdentities base to the nseId type argument.
Imports Belritro.Simplebim.Database
Imports Belritro.Simplebim.Database.Library

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class EntityIdentities
    Inherits EntityIdentities(Of nseId)

    ''' <summary>
    ''' Private, so no code outside this class can create instances.
    ''' </summary>
    Private Sub New()

    End Sub

End Class

End Namespace
