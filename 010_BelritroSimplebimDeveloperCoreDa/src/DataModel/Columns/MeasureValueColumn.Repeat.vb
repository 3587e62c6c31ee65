' Converts every stored measure value of this column into a new unit in place, row by row, as the
' hook the base class calls during a unit change. It also reports single aggregation for the
' column.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel.Columns
    Public NotInheritable Class MeasureValueColumn
        Inherits MeasureValueColumnBase


        Protected Overrides Function ConvertToUnitInternal(newUnit As UnitDefinitionBase) As Boolean
            ' The lambda reads Unit on each call, but the base class assigns the new unit only
            ' after this method returns, so Unit stays the source unit for the whole loop.
            Dim [conversion] As New Func(Of Double, Double)(Function(m) Application.UnitUtility.ConvertMeasureValue(m, Unit, newUnit))
            For Each row As Row In Parent.Table.Rows
                Dim cell As Cell
                cell = row.Cells(Key)
                ' Rows without a value are skipped and stay empty.
                If cell.HasValue Then
                    Dim measureValue As MeasureValue
                    measureValue = DirectCast(cell.Value, MeasureValue)
                    Dim newMeasureValue As New MeasureValue([conversion](measureValue.Value))
                    ' The converted number is stored under the same column key, as a new
                    ' MeasureValue.
                    row.Cells.Add(Key, newMeasureValue)
                End If
            Next

            ' Always True here, so a failed unit change comes only from the base class's
            ' convertibility check.
            Return True
        End Function

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.Single
            End Get
        End Property
    End Class
End Namespace
