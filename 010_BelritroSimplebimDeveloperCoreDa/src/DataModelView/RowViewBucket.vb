' Groups row views under a name and keeps one running total over them, taken either from a single
' column or from the cells that carry a given identity. Callers choose the source through the
' CalculateSum overloads. The key-based overloads resolve the column or identity from the first
' row, then hand off to the private routines. Those routines reset the total, walk every row, add
' each available numeric cell and record which source was used. SumName and SumString read that
' recorded source and unit, so each new calculation replaces the previous total, source and unit.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModelView
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class RowViewBucket
        Inherits RowViewCollection

        ''' <summary>
        ''' The sum fields below start empty and are only written by the private calculation
        ''' routines. At most one of _sumColumn and _sumIdentity is set after a calculation.
        ''' </summary>
        Private _name As String
        Private _sum As Double
        Private _sumColumn As ColumnView
        Private _sumIdentity As IdentityBase
        Private _sumUnit As UnitDefinitionBase

        ''' <summary>
        ''' Only the name is set here. HasSum stays False and Sum stays 0 until a CalculateSum call
        ''' succeeds.
        ''' </summary>
        Friend Sub New(ByVal name As String)
            _name = name
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("", Name, Count)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' The column takes precedence over the identity. The calculation routines always clear the
        ''' other one, so in practice only one is present.
        ''' </summary>
        Public ReadOnly Property SumName As String
            Get
                If HasSumColumn Then
                    Return SumColumn.Name
                ElseIf HasSumIdentity Then
                    Return SumIdentity.Name
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property HasSum As Boolean
            Get
                Return HasSumColumn Or HasSumIdentity
            End Get
        End Property

        Public ReadOnly Property Sum As Double
            Get
                Return _sum
            End Get
        End Property

        ''' <summary>
        ''' With no sum the result is empty. With a sum of 12.5 and no unit it is the plain Double
        ''' text. With a unit, formatting is delegated to the application's unit utility.
        ''' </summary>
        Public ReadOnly Property SumString As String
            Get
                If Not HasSum Then
                    Return String.Empty
                ElseIf Not HasSumUnit Then
                    Return Sum.ToString
                Else
                    Return Application.UnitUtility.MeasureValueString(Sum, SumUnit)
                End If

            End Get

        End Property

        Public ReadOnly Property HasSumColumn As Boolean
            Get
                Return _sumColumn IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SumColumn As ColumnView
            Get
                Return _sumColumn
            End Get
        End Property

        Public ReadOnly Property HasSumIdentity As Boolean
            Get
                Return _sumIdentity IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SumIdentity As IdentityBase
            Get
                Return _sumIdentity
            End Get
        End Property

        Public ReadOnly Property HasSumUnit As Boolean
            Get
                Return _sumUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SumUnit As UnitDefinitionBase
            Get
                Return _sumUnit
            End Get
        End Property

        ''' <summary>
        ''' Calculate sum of selected column in the bucket
        ''' </summary>
        ''' <param name="key">Column for which sum value should be calculated</param>
        ''' <remarks>We suppose, all rows of the bucket have the same set of columns.</remarks>
        Public Sub CalculateSum(key As ColumnKey)
            ' An empty bucket, or a key not found in the first row's filtered-in columns, leaves
            ' any earlier total and source untouched.
            If Count > 0 Then
                Dim column As ColumnView = First.Table.FilteredInColumns.GetColumn(key.Value)
                If column IsNot Nothing Then
                    CalculateSum(column)
                End If
            End If
        End Sub

        Public Sub CalculateSum(column As ColumnView)
            ' Only Double, Integer and measure-value columns are summed. Any other column type
            ' also leaves the previous state unchanged.
            If column Is Nothing Then Exit Sub

            If TypeOf column.ModelColumn Is DoubleColumn Or TypeOf column.ModelColumn Is IntegerColumn Or TypeOf column.ModelColumn Is MeasureValueColumn Then
                CalculateColumnSum(column)
            End If
        End Sub

        ''' <summary>
        ''' Calculate sum of all cells in bucket the identity where is defined with the key
        ''' </summary>
        ''' <param name="key">Identity where is defined cell value</param>
        ''' <remarks>We suppose, all rows of the bucket have the same set of columns.</remarks>
        Public Sub CalculateSum(key As IdentityKey)
            If Count > 0 Then
                Dim identity As IdentityBase = First.ModelRow.Model.Cube.Identities.Item(key)
                If identity IsNot Nothing Then
                    CalculateSum(identity)
                End If
            End If
        End Sub

        Public Sub CalculateSum(identity As IdentityBase)
            If identity IsNot Nothing Then
                CalculateIdentitySum(identity)
            End If
        End Sub

        Private Sub CalculateColumnSum(ByVal a As ColumnView)
            ' The unit is taken from the column passed in, not from the individual rows, so every
            ' row is reported in that one unit.
            _sum = 0

            If a.ColumnType = ColumnType.MeasureValue Then
                _sumUnit = DirectCast(a.ModelColumn, MeasureValueColumnBase).Unit
            Else
                _sumUnit = Nothing
            End If

            Dim column As ColumnView
            Dim row As RowView
            Dim cell As Cell
            Dim value As CellValueBase
            Dim parent As ColumnBase

            For Each row In Me
                ' Each row resolves the column in its own table by key. Rows whose table filters
                ' that column out contribute nothing.
                column = row.Table.FilteredInColumns(a.Key)

                If column IsNot Nothing Then
                    parent = column.ModelColumn
                    cell = row.Cells(parent.Key)

                    ' Only available cells count, and only Double, Integer and measure values are
                    ' added. For example, cells holding 2.5, the integer 3 and an unavailable
                    ' value give a sum of 5.5.
                    If cell.Status = CellStatus.Available Then
                        value = cell.Value

                        If TypeOf value Is DoubleValue Then
                            _sum += CType(value, DoubleValue).Value
                        ElseIf TypeOf value Is IntegerValue Then
                            _sum += CType(value, IntegerValue).Value
                        ElseIf TypeOf value Is MeasureValue Then
                            _sum += CType(value, MeasureValue).Value
                        End If
                    End If
                End If
            Next

            ' The source is recorded after the loop, and the identity is cleared so that SumName
            ' reports the column.
            _sumColumn = a
            _sumIdentity = Nothing
        End Sub

        ''' <summary>
        ''' Unlike the column sum, each row may map the identity to a different column, so the unit
        ''' is discovered while iterating.
        ''' </summary>
        Private Sub CalculateIdentitySum(ByVal a As IdentityBase)
            _sum = 0
            _sumUnit = Nothing

            Dim column As ColumnView
            Dim row As RowView
            Dim cell As Cell
            Dim value As CellValueBase
            Dim parent As ColumnBase

            For Each row In Me
                column = row.Table.FilteredInColumns(a)

                If column IsNot Nothing Then
                    parent = column.ModelColumn

                    ' The unit comes from the first measure-value column met. Values from later
                    ' rows are added as stored.
                    If _sumUnit Is Nothing AndAlso parent.ColumnType = ColumnType.MeasureValue Then _sumUnit = DirectCast(parent, MeasureValueColumnBase).Unit

                    cell = row.Cells(parent.Key)

                    If cell.Status = CellStatus.Available Then
                        value = cell.Value

                        If TypeOf value Is DoubleValue Then
                            _sum += CType(value, DoubleValue).Value
                        ElseIf TypeOf value Is IntegerValue Then
                            _sum += CType(value, IntegerValue).Value
                        ElseIf TypeOf value Is MeasureValue Then
                            _sum += CType(value, MeasureValue).Value
                        End If
                    End If
                End If
            Next

            ' The column is cleared so that HasSumColumn turns False and SumName falls through to
            ' the identity's name.
            _sumColumn = Nothing
            _sumIdentity = a
        End Sub
    End Class
End Namespace
