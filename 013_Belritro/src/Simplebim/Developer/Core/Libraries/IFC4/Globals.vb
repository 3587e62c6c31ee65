Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' The classification key Tables.AddInverseColumn (Tables.InverseColumns.vb) tags inverse columns with, as
    ''' "the IFC class" beside the express-inverse classification: the IFC4 schema classification of
    ''' the DC library.
    ''' </summary>
    Public NotInheritable Class Globals
        Public Const IfcClassId As String = DC.Classifications.KEY_IFC4_SCHEMA

        Private Sub New()
        End Sub
    End Class

End Namespace
