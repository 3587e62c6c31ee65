' Abstract base for the cells of a StreamRow that holds no cells itself. Counting, lookup by key
' or by key value, membership and enumeration each cast Parent to StreamRow and ask the row.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public MustInherit Class StreamRowCellCollection
    Inherits RowCellCollection

    Friend Sub New(parent As StreamRow)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' The count comes from the row's actual cells through GetCellCount, not from the table's
    ''' column count.
    ''' </summary>
    Public Overrides ReadOnly Property Count As Integer
        Get
            Return CType(Parent, StreamRow).GetCellCount
        End Get
    End Property

    Default Friend Overloads Overrides ReadOnly Property Item(columnKeyValue As Integer) As Cell
        Get
            Return CType(Parent, StreamRow).GetCell(columnKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Both indexers go through GetCell with the key's integer value, so a ColumnKey and its raw
    ''' value return the same cell.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property Item(key As ColumnKey) As Cell
        Get
            Return CType(Parent, StreamRow).GetCell(key.Value)
        End Get
    End Property

    Public Overrides Function GetEnumerator1() As IEnumerator
        Return GetEnumerator()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
        Return New StreamRowCellEnumerator(CType(Parent, StreamRow))
    End Function

    ''' <summary>
    ''' Membership asks the row whether it holds a cell for that key value.
    ''' </summary>
    Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
        Get
            Return CType(Parent, StreamRow).ContainsCell(key.Value)
        End Get
    End Property

End Class
End Namespace
