' Adds a time-of-day value as a cell: the column is resolved via PreCheckAddCell and must be
' TimeOfDay or Mixed with Single aggregation, then the cell optionally gets a type name and
' SetCell stores it.
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Add"
        Public Function Add(key As Identification.ColumnKey, value As CellValues.TimeOfDayValue, typeName As String) As Cell
            Dim c As Cell, col As ColumnBase

            If value Is Nothing Then Throw New ArgumentException("key cannot be null.")
            ' The column checks below use the column resolved from the key here.
            col = Me.PreCheckAddCell(key.Value)

            If col.ColumnType = ColumnType.TimeOfDay Or col.ColumnType = ColumnType.Mixed Then
                ' Only Single aggregation is accepted; any other aggregation type is rejected.
                If col.AggregationType = AggregationType.Single Then
                    ' The new cell is bound to the collection's Parent and to the resolved column.
                    c = New Cell(value, Me.Parent, col)
                Else
                    Throw New ArgumentException(String.Format("Cannot add TimeOfDayValue to column '{0}'.", col.AggregationType.ToString()))
                End If
            Else
                ' No cell is created or stored for any other column type.
                Throw New ArgumentException(String.Format("Cannot add TimeOfDayValue to column of type '{0}'.", col.ColumnType))
            End If

            'set the type name
            If Not typeName = Nothing Then c.SetTypeName(typeName)

            'add the cell
            Me.SetCell(c, True)

            'return the cell
            Return c

        End Function
#End Region


    End Class
End Namespace
