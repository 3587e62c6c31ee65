' Holds a group of row views and can work out one total over them, either for a column or for an
' identity. The public CalculateSum overloads turn a column key, column view, identity key or
' identity into a target. One of two private routines then walks every row, finds that target's
' filtered-in column in the row's own table, and adds up the available double, integer or measure
' values. Each run resets the total, records the unit and sets one target while clearing the
' other. SumName, HasSum and SumString therefore describe only the most recent calculation.
Namespace DataModelView
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class RowViewBucket
        Inherits RowViewCollection

        Private _name As String

        ''' <summary>
        ''' Running total. It is reset to zero at the start of each calculation and stays zero when
        ''' no row supplies a usable value.
        ''' </summary>
        Private _sum As Double

        Private _sumColumn As ColumnView
        Private _sumIdentity As Identification.IdentityBase

        ''' <summary>
        ''' Unit of the summed values. It is Nothing when the target is not a measure-value column,
        ''' and SumString then falls back to plain number formatting.
        ''' </summary>
        Private _sumUnit As Units.UnitDefinitionBase

#Region "Debugger Display"
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Shows the bucket in the debugger as its name followed by the row count, for
                ' example "Walls, 12 rows".
                Return String.Format("{0}, {1} rows", Name, Count)
            End Get
        End Property
#End Region

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

#Region "Sum"
        Public ReadOnly Property SumName As String
            Get
                ' The column is checked before the identity. Each calculation leaves only one of
                ' them set, so the order matters only if both were somehow assigned.
                If HasSumColumn Then
                    Return _sumColumn.Name
                ElseIf HasSumIdentity Then
                    Return _sumIdentity.Name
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

        Public ReadOnly Property SumString As String
            Get
                If HasSum Then
                    If HasSumUnit Then
                        ' A unit is known, so the total is formatted together with that unit
                        ' instead of as a bare number.
                        Return Application.UnitUtility.MeasureValueString(Me.Sum, Me.SumUnit)
                    Else
                        ' Without a unit the total is written with Double.ToString, which follows
                        ' the current culture's number format.
                        Dim sumValue As Double = Me.Sum
                        Return sumValue.ToString
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property HasSumColumn As Boolean
            Get
                Return Not _sumColumn Is Nothing
            End Get
        End Property

        Public ReadOnly Property SumColumn As ColumnView
            Get
                Return _sumColumn
            End Get
        End Property

        Public ReadOnly Property HasSumIdentity As Boolean
            Get
                Return Not _sumIdentity Is Nothing
            End Get
        End Property

        Public ReadOnly Property SumIdentity As Identification.IdentityBase
            Get
                Return _sumIdentity
            End Get
        End Property

        Public ReadOnly Property HasSumUnit As Boolean
            Get
                Return Not _sumUnit Is Nothing
            End Get
        End Property

        Public ReadOnly Property SumUnit As Units.UnitDefinitionBase
            Get
                Return _sumUnit
            End Get
        End Property

        Public Sub CalculateSum(key As Identification.ColumnKey)
            ' An empty bucket does nothing and keeps its previous total. The key is resolved
            ' through the first row's table only, so a key missing there skips the calculation
            ' even if other rows have the column.
            If Me.Count > 0 Then
                Dim sumColumn As ColumnView = First.Table.FilteredInColumns(key)
                If Not sumColumn Is Nothing Then
                    CalculateSum(sumColumn)
                End If
            End If
        End Sub

        Public Sub CalculateSum(column As ColumnView)
            If Not column Is Nothing Then
                ' Only double, integer and measure-value model columns are summed. Any other
                ' column type is ignored and the earlier sum state stays as it was.
                If TypeOf column.ModelColumn Is DataCube.DataModel.Columns.DoubleColumn _
                    Or TypeOf column.ModelColumn Is DataCube.DataModel.Columns.IntegerColumn _
                    Or TypeOf column.ModelColumn Is DataCube.DataModel.Columns.MeasureValueColumn _
                    Then
                    CalculateColumnSum(column)
                End If
            End If
        End Sub

        Public Sub CalculateSum(key As Identification.IdentityKey)
            If Me.Count > 0 Then
                ' The identity is looked up in the cube reached from the first row's model. If the
                ' lookup returns Nothing, no recalculation happens.
                Dim identity As Identification.IdentityBase = First.ModelRow.Model.Cube.Identities(key)
                If Not identity Is Nothing Then
                    CalculateSum(identity)
                End If
            End If
        End Sub

        Public Sub CalculateSum(identity As Identification.IdentityBase)
            If Not identity Is Nothing Then
                CalculateIdentitySum(identity)
            End If
        End Sub

        Private Sub CalculateColumnSum(column As ColumnView)
            Dim sumColumn As ColumnView = Nothing
            Dim cell As DataCube.DataModel.Cell = Nothing
            Dim cellvalue As DataCube.DataModel.CellValueBase = Nothing
            Dim modelColumn As DataCube.DataModel.ColumnBase = Nothing
            _sum = 0
            ' The unit comes once from the column that was passed in and applies to every row.
            ' Values in other rows are added without converting them.
            If column.ColumnType = DataCube.DataModel.Columns.ColumnType.MeasureValue Then
                _sumUnit = DirectCast(column.ModelColumn, DataCube.DataModel.Columns.MeasureValueColumnBase).Unit
            Else
                _sumUnit = Nothing
            End If
            For Each row As RowView In Me
                ' Rows can belong to different tables, so the column is looked up again by key in
                ' each row's table. Rows whose table does not expose it are skipped.
                sumColumn = row.Table.FilteredInColumns(column.Key)
                If Not sumColumn Is Nothing Then
                    modelColumn = sumColumn.ModelColumn
                    cell = row(modelColumn.Key)
                    ' Cells that are not Available are skipped, and so are values of other types.
                    ' For example, 2.5 as a double, 3 as an integer and one unavailable cell give
                    ' a sum of 5.5.
                    If cell.Status = DataCube.DataModel.CellStatus.Available Then
                        cellvalue = cell.Value
                        If TypeOf cellvalue Is DataCube.DataModel.CellValues.DoubleValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.DoubleValue).Value
                        ElseIf TypeOf cellvalue Is DataCube.DataModel.CellValues.IntegerValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.IntegerValue).Value
                        ElseIf TypeOf cellvalue Is DataCube.DataModel.CellValues.MeasureValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.MeasureValue).Value
                        End If
                    End If
                End If
            Next
            ' The target is recorded only after the loop and the identity is cleared, so HasSum
            ' becomes true even when no row contributed.
            _sumColumn = column
            _sumIdentity = Nothing
        End Sub

        Private Sub CalculateIdentitySum(identity As Identification.IdentityBase)
            Dim sumColumn As ColumnView = Nothing
            Dim cell As DataCube.DataModel.Cell = Nothing
            Dim cellvalue As DataCube.DataModel.CellValueBase = Nothing
            Dim modelColumn As DataCube.DataModel.ColumnBase = Nothing
            _sum = 0
            _sumUnit = Nothing
            For Each row As RowView In Me
                ' The identity is matched against each row's own table. Different rows may
                ' therefore draw their values from different columns.
                sumColumn = row.Table.FilteredInColumns(identity)
                If Not sumColumn Is Nothing Then
                    modelColumn = sumColumn.ModelColumn
                    ' The unit is taken from the first row whose matching column holds measure
                    ' values. Later rows are neither checked for a different unit nor converted.
                    If _sumUnit Is Nothing Then
                        If modelColumn.ColumnType = DataCube.DataModel.Columns.ColumnType.MeasureValue Then
                            _sumUnit = DirectCast(modelColumn, DataCube.DataModel.Columns.MeasureValueColumnBase).Unit
                        End If
                    End If
                    cell = row(modelColumn.Key)
                    If cell.Status = DataCube.DataModel.CellStatus.Available Then
                        cellvalue = cell.Value
                        If TypeOf cellvalue Is DataCube.DataModel.CellValues.DoubleValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.DoubleValue).Value
                        ElseIf TypeOf cellvalue Is DataCube.DataModel.CellValues.IntegerValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.IntegerValue).Value
                        ElseIf TypeOf cellvalue Is DataCube.DataModel.CellValues.MeasureValue Then
                            _sum += DirectCast(cellvalue, DataCube.DataModel.CellValues.MeasureValue).Value
                        End If
                    End If
                End If
            Next
            ' The column target is cleared, so SumName now reports the identity's name.
            _sumColumn = Nothing
            _sumIdentity = identity
        End Sub
#End Region

    End Class
End Namespace
