' Converts the measure lists held in a list-aggregated column to another unit; each row's list is
' rebuilt item by item rather than changed in place, and rows with no value are left alone.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel.Columns
    Public NotInheritable Class MeasureValueListColumn
        Inherits MeasureValueColumnBase

#Region " Properties "

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.List
            End Get
        End Property

#End Region

#Region " Methods "

        Protected Overrides Function ConvertToUnitInternal(ByVal newUnit As Units.UnitDefinitionBase) As Boolean

            For Each row In Me.Table.Rows
                Dim cell = row.Cells(Me.Key)
                If cell.HasValue Then
                    Dim listValue = DirectCast(cell.Value, MeasureValueList)
                    Dim newValueList = New MeasureValueList()
                    For Each mv In listValue
                        ' Each item is converted from the column's current Unit, so that property
                        ' must still name the old unit while this loop runs.
                        Dim newValue = Application.UnitUtility.ConvertMeasureValue(mv.Value, Me.Unit, newUnit)
                        newValueList.AddItem(newValue)
                    Next
                    row.Cells.Add(Me.Key, newValueList)
                End If
            Next

            Return True

        End Function

#End Region

    End Class
End Namespace
