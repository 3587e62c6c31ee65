Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.Units
Imports RowModel

Namespace Rows

    Friend Class RowCollection2

        Private _items As List(Of RowItem)
        Private _label As String

        ' Hash Code built from the Hash Codes of the Items
        Dim HashCode As Integer
        Private _computedHash As Integer

        Private HasResolvedValue As Boolean

        Friend Property Label As String
            Get
                Return _label
            End Get
            Set(value As String)
                _label = value
            End Set
        End Property

        Friend Property Items As List(Of RowItem)
            Get
                Return _items
            End Get
            Set(value As List(Of RowItem))
                _items = value
                HasResolvedValue = False
            End Set
        End Property

        Friend Sub AddItem(item As RowItem)
            Items.Add(item)
            HasResolvedValue = False
        End Sub

        Friend Function HasItems() As Boolean
            If Items.Count > 0 Then Return True Else Return False
        End Function

        Public Overrides Function GetHashCode() As Integer

            ' This is the value taken over by RefreshHash. Adding or replacing items changes it
            ' only after RefreshHash runs again.
            Return Me.HashCode

        End Function

        Public Sub RefreshHash()

            ' 1. Sort the Items and generate the combined Hash Code
            SortData()

            ' 2. Take over the new Hash Code
            Me.HashCode = _computedHash

        End Sub

        Private Sub SortData()
            ' Sort the Items in a Sequential Way
            If HasResolvedValue = False Then
                _items.Sort()

                _computedHash = 0

                For Each itm As RowItem In _items

                    ' XOR makes the combined hash independent of item order: hashes 5 and 3 give 6
                    ' in either order. Two items with the same hash cancel each other out, and an
                    ' empty list gives 0.
                    _computedHash = _computedHash Xor itm.GetHashCode

                Next

                HasResolvedValue = True
            End If
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean

            ' The types must match exactly, so an instance of a derived class never equals this
            ' one.
            If obj Is Nothing OrElse Me.GetType() IsNot obj.GetType() Then GoTo NEGATIVE

            Dim Castor As RowCollection2

            Castor = CType(obj, RowCollection2)

            ' This reads as (Me.Label = Castor.Label) = False, so differing labels end the
            ' comparison.
            If Me.Label = Castor.Label = False Then GoTo NEGATIVE

            If Me.Items.Count <> Castor.Items.Count Then GoTo NEGATIVE

            ' Sort both collections and compare their combined Hash Codes
            SortData()
            ' Sorting reorders both lists in place, so comparing also changes the item order of
            ' the other collection.
            Castor.SortData()

            ' A matching combined hash does not prove equal items, since different sets can XOR to
            ' the same value. The pairwise loop below decides.
            If Me._computedHash <> Castor._computedHash Then GoTo NEGATIVE

            ' Check if both have the same Items
            For i = 0 To Me.Items.Count - 1

                Dim item1 As RowItem
                Dim item2 As RowItem

                item1 = Me._items(i)
                item2 = Castor.Items(i)

                ' Comparing by index relies on both lists having just been sorted by the same
                ' ordering.
                If item1.Equals(item2) = False Then GoTo NEGATIVE

            Next

POSITIVE:

            Return True

NEGATIVE:

            Return False

        End Function

    End Class

End Namespace

Namespace RowModel

    Friend Class RowItem
        Implements IComparable(Of RowItem)

        Private _property As RowGroupProperty
        Private _value As CellValueBase
        Private _context As String
        Private _uri As String
        Private _columnBinding As Integer
        Private _hashcode As Integer

        Friend Property CellValue As CellValueBase
            Get
                Return _value
            End Get
            Set(value As CellValueBase)
                _value = value
            End Set
        End Property

        Public Property GroupProperty As RowGroupProperty
            Get
                Return _property
            End Get
            Set(value As RowGroupProperty)
                _property = value
            End Set
        End Property

        Friend Property UnitLabel As String
            Get
                Return _context
            End Get
            Set(value As String)
                _context = value
            End Set
        End Property

        Friend ReadOnly Property UnitDisplayName As String
            Get

                Return GetValueTypeNameFromCol(_uri)

            End Get
        End Property

        Friend ReadOnly Property IsResolved As Boolean
            Get
                ' This reads the flag of the group property, not a state of this item.
                Return _property.HasResolvedValue
            End Get
        End Property

        Private Function GetValueTypeNameFromCol(col As String) As String

            ' Both sides are upper-cased, so the unit name matches regardless of case. _uri must
            ' be set, or ToUpper fails.
            Select Case col.ToUpper

                Case UnitType.Count.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.INTEGER.ToUpper

                Case UnitType.Length.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.LENGTH_MEASURE.ToUpper

                Case UnitType.Mass.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.MASS.ToUpper

                Case UnitType.Volume.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.VOLUME_MEASURE.ToUpper

                Case UnitType.Area.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.AREA_MEASURE.ToUpper

                Case UnitType.Dimensionless.ToString.ToUpper

                    Return IfcAnnotation.ValueTypeName.RATIO_MEASURE.ToUpper

                ' None, Price and unknown units all yield an empty type name, which
                ' GetUnitDescription turns into an empty unit label.
                Case UnitType.None.ToString.ToUpper

                    Return String.Empty

                Case UnitType.Monetary.ToString.ToUpper

                    ' IFC supports no 'Price' unit as Measure Type...
                    Return String.Empty

                Case Else

                    Return String.Empty

            End Select

        End Function

        Friend Function GetUnitDescription() As String

            ' This is keyed on the IFC measure type name, so only the six units mapped above get a
            ' unit label.
            Select Case UnitDisplayName.ToUpper

                Case IfcAnnotation.ValueTypeName.INTEGER.ToUpper

                    Return IfcAnnotation.ValueUnitName.Count

                Case IfcAnnotation.ValueTypeName.LENGTH_MEASURE.ToUpper

                    Return IfcAnnotation.ValueUnitName.M

                Case IfcAnnotation.ValueTypeName.MASS.ToUpper

                    Return IfcAnnotation.ValueUnitName.KG

                Case IfcAnnotation.ValueTypeName.VOLUME_MEASURE.ToUpper

                    Return IfcAnnotation.ValueUnitName.M3

                Case IfcAnnotation.ValueTypeName.AREA_MEASURE.ToUpper

                    Return IfcAnnotation.ValueUnitName.M2

                Case IfcAnnotation.ValueTypeName.RATIO_MEASURE.ToUpper

                    Return IfcAnnotation.ValueUnitName.Percent

                Case UnitType.None.ToString

                    Return String.Empty

                Case UnitType.Monetary.ToString

                    Return String.Empty

                Case Else

                    Return String.Empty

            End Select

        End Function


        Public Function CompareTo(o As RowItem) As Integer Implements IComparable(Of RowItem).CompareTo

            Dim compared As Integer

            compared = GetHashCode.CompareTo(o.GetHashCode)

            ' In case of of equality in Measures we need to check against the ColumnProperty themselfes
            If compared = 0 Then
                ' Items with equal hashes are ordered next by column binding. Only when that also
                ' ties does the measured amount decide.
                compared = _columnBinding.CompareTo(o._columnBinding)
                If compared <> 0 Then Return compared
                ' If Types and Columns are the same we simplzy compare only by measurement value
                ' We only sort by Measurements for the moment, not by Text or Lists!!!
                Dim A As Double

                ' Only measure values are ordered by amount. Any other cell value counts as equal
                ' here.
                If TypeOf CellValue Is MeasureValue = True Then
                    A = CType(_value, MeasureValue).Value
                Else
                    ' Abort Comparison in case we check agains Text Cells or Colletions Cells
                    Return 0
                    ' Never ever sort Text Cells by Datacube Internal Value, otherwise Text Values will not be interpreted relative to it's unit. If we compare text values we may use the TextCells sorting logic, virtually assigning a datacube column to them.
                    ' Sorting Logic will always differ for the same cell being bound to different columns!!!
                End If

                ' The other value is cast to MeasureValue, so when this item holds a measure the
                ' other item must too.
                Return A.CompareTo(CType(o._value, MeasureValue).Value)

            Else
                ' Sort by Hashcode and return Comparison Integer
                Return compared
            End If

        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _hashcode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False

            If Not TypeOf obj Is RowItem Then Return False

            Dim other As RowItem = CType(obj, RowItem)

            ' Equality uses the column binding and the cell value, not the stored hash code.
            If _columnBinding <> other._columnBinding Then Return False

            If Me.CellValue.Equals(other.CellValue) = False Then Return False

            Return True
        End Function

    End Class

End Namespace
