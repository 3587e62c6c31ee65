Namespace DataModel.Columns
''' <summary>Provides concrete implementation for a measure value column.</summary>
''' <remarks>This class provides only a pure measure value column type. I.e. this class is an aggregatable class.
'''      I.e. this column type is used in value cells to hold measure values.</remarks>
Public NotInheritable Class MeasureValueColumn
   Inherits MeasureValueColumnBase

   Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal unitType As Core.Units.UnitType, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
       MyBase.New(identity, unitType, parent, keyValue)
   End Sub

   ''' <summary>Gets the aggregation type of this column instance. To define the way aggregation is done.</summary>
   ''' <value>The aggregation type. Not aggregationable column types return Single as aggregation type.</value>
   Public Overrides ReadOnly Property AggregationType As AggregationType
      Get
         Return AggregationType.Single
      End Get
   End Property

   ''' <summary>Sets the new source unit and converts the whole column in a simple unit.</summary>
   Protected Overrides Function ConvertToUnitInternal(newUnit As Units.UnitDefinitionBase) As Boolean
      For Each row In Parent.Table.Rows
         Dim cell = row.Cells(Key)
         ' Cells without a value are left as they are and not converted.
         If Not cell.HasValue Then
            Continue For
         End If
         Dim value = CType(cell.Value, CellValues.MeasureValue).Value
         ' Unit is read on every row, so it must stay the source unit for the whole loop.
         Dim newValue = Application.UnitUtility.ConvertMeasureValue(value, Unit, newUnit)
         Dim newMeasureValue = New CellValues.MeasureValue(newValue)
         ' The converted value is written back under the same Key as a new MeasureValue.
         row.Cells.Add(Key, newMeasureValue)
      Next
      ' Always True; no per-row result is reported.
      Return True
   End Function

End Class

End Namespace
