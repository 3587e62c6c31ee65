' Bundles one cell as a value type: its identity, column, value with unit, source string record,
' and an integer index.
Namespace ColumnModel
Structure ColumnCell
    Friend Identity As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase
    ''' <summary>
    ''' Typed as Object, so any kind of value fits, and value types are boxed when stored here.
    ''' </summary>
    Friend Value As Object
    Friend Column As Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType
    Friend Unit As Belritro.simplebim.Developer.Core.Units.UnitType
    Friend Source As StringRecords.StringRecord
    Friend Index As Integer
End Structure
End Namespace
