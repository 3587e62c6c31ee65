' Builds the cells of a data-cube row, with one set of methods for each value kind: single
' logical, logical list, measure, measure list, reference and reference list. Each checked Add
' looks up the column from its key through the parent's column collection and checks that the
' column type and aggregation fit the value. It then wraps the value in a new Cell bound to the
' parent and that column, sets an optional content type name, and calls UpdateReferences with
' True. Each AddUnsafe takes the column directly, skips the lookup and both checks, and calls
' UpdateReferences with False.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Logical"

        ''' <summary>
        ''' Unlike the other checked overloads, this one has no Nothing check on the value. The raw
        ''' LogicalType is wrapped in a LogicalValue below instead of being stored as given.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As LogicalType, typeName As String) As Cell
            Dim Column As ColumnBase = Nothing

            Column = Me.Parent.ColumnCollection(key.Value)

            ' Logical and Mixed columns both accept a logical value. Any other column type, such
            ' as Reference, is rejected before any cell is created.
            Select Case Column.ColumnType
                Case ColumnType.Logical, ColumnType.Mixed
                    ' The value is a single item, so only Single aggregation passes. For example,
                    ' a Mixed column with List aggregation rejects this value, but it accepts a
                    ' LogicalValueList through the list overload.
                    If Column.AggregationType <> AggregationType.Single Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res = New Cell(New LogicalValue(value), Me.Parent, Column)

            ' Nothing and an empty string are treated alike. Both leave ContentType as the Cell
            ' constructor set it, so a type name is applied only when it has text.
            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            ' This is the only difference in the cell build between Add and AddUnsafe: the checked
            ' path passes True to UpdateReferences and the unchecked path passes False. Keep the
            ' flag if you merge the two paths.
            UpdateReferences(res, True)

            Return res
        End Function

        ''' <summary>
        ''' Passes String.Empty where the other short overloads pass Nothing. The IsNullOrEmpty test
        ''' treats both the same, so neither sets a content type.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As LogicalType) As Cell
            Return AddUnsafe(column, value, String.Empty)
        End Function

        ''' <summary>
        ''' The caller must make sure the column fits a single logical value. Nothing here checks
        ''' the column type or aggregation, and no key lookup happens.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As LogicalType, typeName As String) As Cell
            Dim newCell = New Cell(New LogicalValue(value), Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                newCell.ContentType = typeName
            End If
            UpdateReferences(newCell, False)

            Return newCell
        End Function

#End Region

#Region "LogicalList"

        ''' <summary>
        ''' Forwards with a Nothing type name, so the new cell keeps the content type its
        ''' constructor gave it.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As LogicalValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        Public Function Add(key As ColumnKey, value As LogicalValueList, typeName As String) As Cell

            Dim Column As ColumnBase = Nothing

            ' The null check runs before the column lookup. A Nothing list fails with this message
            ' even when the key would not resolve.
            If value Is Nothing Then
                Throw New ArgumentException("The input value is nothing")
            End If

            Column = Me.Parent.ColumnCollection(key.Value)

            Select Case Column.ColumnType
                Case ColumnType.Logical, ColumnType.Mixed
                    ' List values need a column with List aggregation. A Single-aggregation
                    ' logical column rejects a list here.
                    If Column.AggregationType <> AggregationType.List Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res As Cell = Nothing

            res = New Cell(value, Me.Parent, Column)

            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            UpdateReferences(res, True)
            Return res
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As LogicalValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As LogicalValueList, typeName As String) As Cell
            ' The list object is passed to Cell as given, with no Nothing check, conversion or
            ' column check.
            Dim newCell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                newCell.ContentType = typeName
            End If
            UpdateReferences(newCell, False)
            Return newCell
        End Function

#End Region

#Region "Measures"

        Public Function Add(key As ColumnKey, value As MeasureValue) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Same order as the logical list overload: Nothing check, column lookup, type and
        ''' aggregation check, cell creation, optional type name, then the reference update.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As MeasureValue, typeName As String) As Cell
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then
                Throw New ArgumentException("The input value is nothing")
            End If

            Column = Me.Parent.ColumnCollection(key.Value)

            Select Case Column.ColumnType
                ' MeasureValue and Mixed columns accept measures. A Logical column rejects them
                ' here, even though it accepts logical values.
                Case ColumnType.MeasureValue, ColumnType.Mixed
                    If Column.AggregationType <> AggregationType.Single Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res As Cell

            res = New Cell(value, Me.Parent, Column)

            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            UpdateReferences(res, True)

            Return res
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As MeasureValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As MeasureValue, typeName As String) As Cell
            ' No validation happens, so a measure can be put on a column of any type or
            ' aggregation through this path.
            Dim newCell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                newCell.ContentType = typeName
            End If
            UpdateReferences(newCell, False)

            Return newCell
        End Function

#End Region

#Region "MeasureList"

        Public Function Add(key As ColumnKey, value As MeasureValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        Public Function Add(key As ColumnKey, value As MeasureValueList, typeName As String) As Cell
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then
                Throw New ArgumentException("The input value is nothing")
            End If

            Column = Me.Parent.ColumnCollection(key.Value)

            Select Case Column.ColumnType
                Case ColumnType.MeasureValue, ColumnType.Mixed
                    ' Requires List aggregation, as the logical list overload does, but only on
                    ' MeasureValue or Mixed columns.
                    If Column.AggregationType <> AggregationType.List Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res As Cell

            res = New Cell(value, Me.Parent, Column)

            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            UpdateReferences(res, True)
            Return res
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As MeasureValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As MeasureValueList, typeName As String) As Cell
            Dim newCell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                newCell.ContentType = typeName
            End If
            UpdateReferences(newCell, False)
            Return newCell
        End Function

#End Region

#Region "Reference"

        Public Function Add(key As ColumnKey, value As ReferenceValue) As Cell
            Return Add(key, value, Nothing)
        End Function

        Public Function Add(key As ColumnKey, value As ReferenceValue, typeName As String) As Cell
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then
                Throw New ArgumentException("The input value is nothing")
            End If

            Column = Me.Parent.ColumnCollection(key.Value)

            Select Case Column.ColumnType
                ' Only Reference columns accept references. Unlike logical and measure values, a
                ' Mixed column falls to Case Else and throws.
                Case ColumnType.Reference
                    If Column.AggregationType <> AggregationType.Single Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res As Cell

            res = New Cell(value, Me.Parent, Column)

            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            UpdateReferences(res, True)
            Return res
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As ReferenceValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As ReferenceValue, typeName As String) As Cell
            ' The reference is stored as given. Unlike the checked list overload, it is neither
            ' converted to the column's target type nor updated.
            Dim newCell = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                newCell.ContentType = typeName
            End If
            UpdateReferences(newCell, False)
            Return newCell
        End Function

#End Region

#Region "ReferenceList"

        Public Function Add(key As ColumnKey, value As ReferenceValueList) As Cell
            Return Add(key, value, Nothing)
        End Function


        ''' <summary>
        ''' This is the only Add in the file that does not store the input object directly. It
        ''' stores a converted copy that has been updated against this row's parent and column.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As ReferenceValueList, typeName As String) As Cell
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then
                Throw New ArgumentException("The input value is nothing")
            End If

            Column = Me.Parent.ColumnCollection(key.Value)

            Select Case Column.ColumnType
                Case ColumnType.Reference
                    If Column.AggregationType <> AggregationType.List Then
                        Throw New ArgumentException("The input aggregation type does not match to the column's item type: " + Column.AggregationType.ToString)
                    End If
                Case Else
                    Throw New ArgumentException("The input content type does not match to the column's content type: " + Column.ColumnType.ToString)
            End Select

            Dim res As Cell = Nothing

            Dim contentReference As ReferenceValueList

            ' A nonzero column TargetType takes precedence. When it is zero, the list is converted
            ' to its own TargetType, so the stored list is still the result of ConvertTo and not
            ' the original object.
            If Column.TargetType <> 0 Then
                ' The CType cast throws if ConvertTo returns something other than a
                ' ReferenceValueList.
                contentReference = CType(value.ConvertTo(Column.TargetType), ReferenceValueList)
            Else
                contentReference = CType(value.ConvertTo(value.TargetType), ReferenceValueList)
            End If

            ' The converted list is tied to this row's parent and column before the cell is built,
            ' so the cell is created with an already updated list.
            contentReference.Update(Me.Parent, Column)

            res = New Cell(contentReference, Me.Parent, Column)

            If Not String.IsNullOrEmpty(typeName) Then
                res.ContentType = typeName
            End If

            UpdateReferences(res, True)

            Return res
        End Function

        ''' <summary>
        ''' Forwards with a Nothing type name. Like the other AddUnsafe overloads, it does no column
        ''' or value check of its own.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As ReferenceValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

#End Region

    End Class


End Namespace
