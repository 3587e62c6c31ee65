' Adds typed cells to a row's cell collection, with one overload family each for Boolean, Double
' and Integer scalars and for their value lists. Each checked Add resolves the column from the key
' through PreCheckAddCell. It rejects a column whose type is neither the value's type nor Mixed,
' or whose aggregation does not match the value (Single for scalars, List for lists). It then
' builds a Cell bound to the collection's Parent, optionally stamps a type name, and stores the
' cell with SetCell(cell, True). The AddUnsafe overloads take an already resolved ColumnBase,
' perform none of these checks and store with SetCell(cell, False); the shorter overloads forward
' a Nothing type name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)


        ''' <summary>
        ''' Checked Boolean scalar add. A Mixed column with Single aggregation accepts the value,
        ''' while a Boolean column with List aggregation is rejected by the second case.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As Boolean, ByVal typeName As String) As Cell

            Dim cell As Cell
            Dim value2 As CellValueBase
            Dim column As ColumnBase = Nothing

            ' The column is obtained from the key's Value before any type test, so both checks
            ' below read the column that PreCheckAddCell returns.
            column = Me.PreCheckAddCell(key.Value)

            ' Select Case True runs only the first case that holds, so a wrong column type is
            ' reported before a wrong aggregation. A Double column with List aggregation therefore
            ' fails on its type, not on its aggregation.
            Select Case True
                Case Not (column.ColumnType = ColumnType.Boolean Or column.ColumnType = ColumnType.Mixed)
                    Throw New ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.Single)
                    Throw New ArgumentException(My.Resources.information.StringBooleanCollectionCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            ' A scalar is wrapped in a BooleanValue before the Cell is built, whereas the list
            ' overloads hand their list to the Cell constructor unwrapped.
            value2 = New BooleanValue(value)
            cell = New Cell(value2, Me.Parent, column)

            ' The type name is applied only when it is non-empty, so passing Nothing or an empty
            ' string leaves the type name as the Cell constructor set it.
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            ' The checked path passes True to SetCell, and the AddUnsafe overloads pass False;
            ' apart from the checks, this flag is the only difference between the two paths.
            Me.SetCell(cell, True)

            Return cell
        End Function

        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Takes the column directly instead of a key, so no PreCheckAddCell lookup is made and the
        ''' column's type and aggregation are never compared with the value here. For example, an
        ''' Integer column with List aggregation is handed a Boolean cell without this method
        ''' objecting.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean, ByVal typeName As String) As Cell
            Dim cell As Cell
            Dim value2 As CellValueBase = New BooleanValue(value)

            cell = New Cell(value2, Me.Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)

            Return cell
        End Function


        Public Function Add(ByVal key As ColumnKey, ByVal value As BooleanValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Checked Boolean list add. A Nothing list is rejected before PreCheckAddCell runs, so the
        ''' column is not even looked up in that case.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As BooleanValueList, ByVal typeName As String) As Cell

            Dim cell As Cell

            Dim column As ColumnBase = Nothing

            If Not value Is Nothing Then
                column = Me.PreCheckAddCell(key.Value)
            Else
                Throw New ArgumentException(My.Resources.information.StringColumnCannotBeSetToNothing)
            End If

            Select Case True
                ' Same type rule as the scalar overload, but the aggregation must be List. A
                ' Boolean column with Single aggregation is therefore rejected here, while the
                ' scalar overload would accept it.
                Case (column.ColumnType <> ColumnType.Boolean And column.ColumnType <> ColumnType.Mixed)
                    Throw New System.ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.List)
                    Throw New System.ArgumentException(My.Resources.information.StringBooleanValueCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            ' The list object itself becomes the cell's value; it is not wrapped in a value class
            ' the way scalars are.
            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)
            Return cell

        End Function
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As BooleanValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Unlike the checked list overload, this one has no Nothing test, so a Nothing list is
        ''' passed straight to the Cell constructor.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As BooleanValueList, ByVal typeName As String) As Cell

            Dim cell As Cell

            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)
            Return cell

        End Function


        Public Function Add(ByVal key As ColumnKey, ByVal value As Double) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Checked Double scalar add, following the same order as the Boolean overload: look up the
        ''' column, check the type, check the aggregation, build the cell, set the type name, store.
        ''' An Integer column is refused even though the value is numeric, because only a Double or
        ''' Mixed column type is accepted.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As Double, ByVal typeName As String) As Cell

            Dim cell As Cell
            Dim value2 As CellValueBase
            Dim column As ColumnBase = Nothing

            column = Me.PreCheckAddCell(key.Value)


            Select Case True
                Case Not (column.ColumnType = ColumnType.Double Or column.ColumnType = ColumnType.Mixed)
                    Throw New ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.Single)
                    Throw New ArgumentException(My.Resources.information.StringDoubleCollectionCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            ' The Double is wrapped in a DoubleValue so that the Cell receives a CellValueBase,
            ' just as the Boolean and Integer scalars are.
            value2 = New DoubleValue(value)
            cell = New Cell(value2, Me.Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)

            Return cell
        End Function

        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Unchecked Double scalar add; the caller's column is used exactly as given.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double, ByVal typeName As String) As Cell
            Dim cell As Cell
            Dim value2 As CellValueBase = New DoubleValue(value)

            cell = New Cell(value2, Me.Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)

            Return cell

        End Function

        Public Function Add(ByVal key As ColumnKey, ByVal value As DoubleValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Checked Double list add. It requires a non-Nothing list and a Double or Mixed column
        ''' whose aggregation is List.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As DoubleValueList, ByVal typeName As String) As Cell

            Dim cell As Cell
            Dim column As ColumnBase = Nothing

            If Not value Is Nothing Then
                column = Me.PreCheckAddCell(key.Value)
            Else
                Throw New ArgumentException(My.Resources.information.StringColumnCannotBeSetToNothing)
            End If

            Select Case True
                Case (column.ColumnType <> ColumnType.Double And column.ColumnType <> ColumnType.Mixed)
                    Throw New ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.List)
                    Throw New ArgumentException(My.Resources.information.StringDoubleValueCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)
            Return cell

        End Function
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As DoubleValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' No Nothing test and no column checks are made before the list is stored.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As DoubleValueList, ByVal typeName As String) As Cell

            Dim cell As Cell

            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)
            Return cell

        End Function


        Public Function Add(ByVal key As ColumnKey, ByVal value As Integer) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Checked Integer scalar add. A Mixed column with Single aggregation accepts the value; a
        ''' Double column is rejected on its type before its aggregation is looked at.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As Integer, ByVal typeName As String) As Cell

            Dim cell As Cell
            Dim value2 As CellValueBase
            Dim column As ColumnBase = Nothing

            column = Me.PreCheckAddCell(key.Value)

            Select Case True
                Case Not (column.ColumnType = ColumnType.Integer Or column.ColumnType = ColumnType.Mixed)
                    Throw New ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.Single)
                    Throw New ArgumentException(My.Resources.information.StringIntegerCollectionCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            ' Wrapping the value in an IntegerValue gives the Cell a CellValueBase, consistent
            ' with the other scalar overloads.
            value2 = New IntegerValue(value)
            cell = New Cell(value2, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)

            Return cell
        End Function

        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Unchecked Integer scalar add, mirroring the Boolean and Double versions.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer, ByVal typeName As String) As Cell
            Dim cell As Cell
            Dim value2 As CellValueBase = New IntegerValue(value)

            cell = New Cell(value2, Me.Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)

            Return cell
        End Function

        Public Function Add(ByVal key As ColumnKey, ByVal value As IntegerValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Checked Integer list add. A Nothing list throws before the column lookup, and an Integer
        ''' or Mixed column must have List aggregation.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As IntegerValueList, ByVal typeName As String) As Cell
            Dim cell As Cell
            Dim column As ColumnBase = Nothing

            If Not value Is Nothing Then
                column = Me.PreCheckAddCell(key.Value)
            Else
                Throw New ArgumentException(My.Resources.information.StringColumnCannotBeSetToNothing)
            End If

            Select Case True
                Case (column.ColumnType <> ColumnType.Integer And column.ColumnType <> ColumnType.Mixed)
                    Throw New ArgumentException(My.Resources.information.StringIncorrectColumnType + " " + column.ColumnType.ToString())
                Case (column.AggregationType <> AggregationType.List)
                    Throw New ArgumentException(My.Resources.information.StringIntegerValueCannotBeAddedToColumn + column.AggregationType.ToString())
            End Select

            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)
            Return cell

        End Function
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As IntegerValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Stores the list in the given column without checking the list for Nothing or the column
        ''' for a matching type and aggregation.
        ''' </summary>
        Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As IntegerValueList, ByVal typeName As String) As Cell

            Dim cell As Cell

            cell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)
            Return cell

        End Function

        ''' <summary>
        ''' Unlike the other two-argument overloads, which forward Nothing, this one forwards
        ''' String.Empty as the type name.
        ''' </summary>
        Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalType) As Cell
            Return Add(key, value, String.Empty)
        End Function

    End Class

End Namespace
