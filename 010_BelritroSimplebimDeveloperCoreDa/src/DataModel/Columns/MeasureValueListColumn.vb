' Holds list measure values and converts them to a new unit. Conversion walks every row of the
' parent table and rebuilds each cell's MeasureValueList with every number converted from the
' current unit to the requested one. It then stores the new list in the row's cells under this
' column's key. The base class calls it from TryUpdateUnit and RemoveUnitOverride and changes
' _unit only afterwards.
#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Rows
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cells
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel.Columns

   ''' <summary>Contains list values (0..n), value and unit can be reassigned, values can not be removed or inserted, data are static</summary>
   Public NotInheritable Class MeasureValueListColumn
      Inherits MeasureValueColumnBase

      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal unitType As Core.Units.UnitType, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
          MyBase.New(identity, unitType, parent, keyValue)
      End Sub

#Region " Read-Only Properties "

      Public Overrides ReadOnly Property AggregationType() As AggregationType
         Get
            Return AggregationType.List
         End Get
      End Property

#End Region 'Properties

#Region " ConvertToUnitInternal "

      ''' <summary>
      ''' Converts all values in the column to the desired unit.
      ''' </summary>
      Protected Overrides Function ConvertToUnitInternal(ByVal newUnit As UnitDefinitionBase) As Boolean
         Dim mv As MeasureValue

         ' This reads the unit before the base class replaces or clears _unit, so it is the unit
         ' the stored numbers are in now. Reading it after the base class updates _unit would
         ' convert values from the wrong unit.
         Dim oldUnit As Units.UnitDefinitionBase = Me.Unit
         Dim dblNew As Double
         Dim dblOld As Double
         Dim mvl As MeasureValueList
         Dim mvlNew As MeasureValueList
         Dim dbllist As List(Of List(Of Double))
         Dim lstDbl As List(Of Double)

         ' Rows whose cell has no value are skipped and keep no entry.
         For Each currentRow As Row In Parent.Table.Rows
            Dim currentCell As Cell = currentRow.Cells.Item(Me.Key)

            If currentCell.HasValue Then

               mvl = CType(currentCell.Value, MeasureValueList)

               ' Nested lists are converted in place within the lists returned by
               ' AsListOfListDouble and then loaded into a fresh MeasureValueList. Flat lists are
               ' converted item by item into a new list in their original order.
               If Me.IsListOfList Then
                  dbllist = mvl.AsListOfListDouble()

                  For Each lstDbl In dbllist
                     For j As Integer = 0 To lstDbl.Count - 1
                        dblOld = lstDbl.Item(j)
                        dblNew = Application.UnitUtility.ConvertMeasureValue(dblOld, oldUnit, newUnit)
                        lstDbl.Item(j) = dblNew
                     Next
                  Next

                  mvlNew = New MeasureValueList
                  mvlNew.FromListOfList(dbllist)

               Else

                  mvlNew = New MeasureValueList
                  For Each mv In mvl

                     dblNew = Application.UnitUtility.ConvertMeasureValue(mv.Value, oldUnit, newUnit)
                     mvlNew.AddItem(dblNew)

                  Next

               End If

               ' now replace the current one by the new one
               currentRow.Cells.Add(Key, mvlNew)

            End If
         Next

         ' Returns True whatever the rows hold, so the False branch in TryUpdateUnit is never
         ' reached through this override.
         Return True

      End Function

#End Region 'Methods

   End Class

End Namespace
