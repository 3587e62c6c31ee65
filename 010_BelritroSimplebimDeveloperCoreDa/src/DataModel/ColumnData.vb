' Groups rows by their cell value in one column: each distinct CellData becomes a dictionary key
' mapped to the rows that hold it, kept in input order. The grouping is computed once at
' construction, and the shown code never refreshes it.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModel
Public Class ColumnData

    Public Sub New(ByVal column As ColumnBase)
        ' Without an explicit row set, every row of the column's table is grouped.
        Me.Initialize(column, column.Table.Rows)
    End Sub

    Public Sub New(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row))
        Me.Initialize(column, rows)
    End Sub

    Private Sub Initialize(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row))

        Me.myTable = column.Table
        Dim columnKeyValue As Integer = column.Key.Value

        Me.myData = New Dictionary(Of CellData, RowCollection)

        Dim matchingRows As RowCollection = Nothing
        For Each currentRow As Row In rows


            ' Grouping relies on CellData equality, so rows A, B and C with values 1, 2 and 1
            ' yield {1: [A, C], 2: [B]}.
            Dim dataKey As New CellData(currentRow.Cells(columnKeyValue))
            If Not Me.myData.TryGetValue(dataKey, matchingRows) Then
                matchingRows = New RowCollection
                Me.myData.Add(dataKey, matchingRows)
            End If
            matchingRows.Add(currentRow)
        Next

    End Sub

    Private myTable As Table

    Public ReadOnly Property Table As Table
        Get
            Return Me.myTable
        End Get
    End Property

    Private myData As Dictionary(Of CellData, RowCollection)

    ''' <summary>
    ''' Returns the internal dictionary itself, so any change a caller makes alters this object's
    ''' grouping.
    ''' </summary>
    Public ReadOnly Property Data As Dictionary(Of CellData, RowCollection)
        Get
            Return Me.myData
        End Get
    End Property

End Class
End Namespace
