Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' A cell to write: the column identity, value, column type and unit (for measure columns),
    ''' and the string pool index kept after the first write of a string value.
    ''' </summary>
    Friend Class CellSpec
        Friend Identity As Global.Belritro.Simplebim.Developer.Core.DataCube.Identification.SemanticIdentity
        Friend Value As Object
        Friend ColumnType As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType
        Friend Unit As Global.Belritro.Simplebim.Developer.Core.Units.UnitType
        Friend StringIndex As Integer
    End Class

End Class
End Namespace
