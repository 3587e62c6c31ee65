' Adds typed cells (text, string lists, reference lists, dates and date-times) to a row's cell
' collection by building a Cell bound to Parent and a column, setting an optional type name and
' then calling UpdateReferences. The Add overloads resolve the column from a ColumnKey through
' Parent.Item, reject a null value or a column whose ColumnType or AggregationType does not fit,
' and pass True to UpdateReferences when they create a cell. The AddUnsafe overloads take a
' ColumnBase directly, skip those checks and pass False. String values are produced by the cube's
' raw item collection cast to CellUpdates.CellRemover, either from text or from an index. The
' single-valued string paths return the existing cell instead of a new one when it already holds
' the same text or index.
Option Infer Off
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Rows
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

        ''' <summary>
        ''' Aligns the list's schema key with the column's before wrapping it. A column with
        ''' SchemaKey.None or a matching key keeps the list as given; otherwise, for example a
        ''' column keyed X and a list keyed Y, the list is transformed to X and DirectCast back to
        ''' ReferenceValueList.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As ReferenceValueList, typeName As String) As Cell

            Dim listValue As ReferenceValueList
            Dim result As Cell

            If column.SchemaKey = SchemaKey.None Then

                listValue = value

            ElseIf value.SchemaKey = column.SchemaKey Then

                listValue = value

            Else

                listValue = DirectCast(value.Transform(column.SchemaKey), ReferenceValueList)

            End If

            ' The list is attached to Parent and the column before the Cell is constructed around
            ' it.
            AttachInterCollectionObject(listValue, Parent, column)
            result = New Cell(listValue, Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                SetType(result, typeName)
            End If

            UpdateReferences(result, False)

            Return result
        End Function

        Public Function Add(key As ColumnKey, value As String) As Cell

            Return Add(key, value, Nothing)
        End Function

        Public Function Add(key As ColumnKey, value As String, typeName As String) As Cell

            Dim column As ColumnBase = Nothing
            Dim existingCell As Cell
            Dim newCell As Cell
            Dim typedCellValue As CellValues.StringValue
            Dim result As Cell

            If value Is Nothing Then
                ' A null value is rejected before the key is resolved, so no column lookup happens
                ' for it.
                Throw New ArgumentException(DirectCast(GetResourceString(23006), String))
            Else
                column = Parent.Item(key.Value)
            End If

            ' Only String and Mixed columns accept plain text here.
            If Not (column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed) Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(23162), String), column.ColumnType))

            End If

            ' Only single-valued columns take one string; list columns go through the
            ' StringValueList overloads.
            If column.AggregationType <> AggregationType.Single Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(20128), String), column.AggregationType.ToString()))

            End If

            existingCell = Item(column.Key)

            ' Reuse case: the current cell is Available, holds a StringValue and its text equals
            ' the new text. Example: the cell holds "A" and Add(key, "A", "T") just sets type "T"
            ' on it and returns it, with no new cell and no UpdateReferences call.
            If existingCell.ValueStatus = CellStatus.Available AndAlso
                TypeOf existingCell.Value Is CellValues.StringValue AndAlso
                DirectCast(existingCell.Value, CellValues.StringValue).Value = value Then

                ' On the reuse path an empty or Nothing type name clears the type to String.Empty,
                ' whereas a new cell simply leaves its type unset.
                If String.IsNullOrEmpty(typeName) Then
                    SetType(existingCell, String.Empty)
                Else
                    SetType(existingCell, typeName)
                End If

                result = existingCell

            Else

                newCell = New Cell(Parent, column)

                ' DirectCast throws if the raw collection is not a CellRemover; the remover builds
                ' the StringValue for the new cell from the text.
                typedCellValue = DirectCast(model.Cube.Items.RawCollection, CellUpdates.CellRemover).CreateStringValue(newCell, value)
                newCell.SetValueUnsafe(DirectCast(typedCellValue, CellValueBase))

                If Not String.IsNullOrEmpty(typeName) Then
                    SetType(newCell, typeName)
                End If

                ' Only a newly built cell is registered with UpdateReferences; the reuse branch
                ' above skips it.
                UpdateReferences(newCell, True)

                result = newCell

            End If

            Return result
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As String) As Cell
            ' Passing Nothing means IsNullOrEmpty is true, so no type is set.
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Unlike Add, there is no validation or comparison with the current cell; a new cell is
        ''' always built and registered with False.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As String, ByVal typeName As String) As Cell

            Dim typedCellValue As CellValues.StringValue
            Dim result As Cell = New Cell(Parent, column)

            typedCellValue = DirectCast(model.Cube.Items.RawCollection, CellUpdates.CellRemover).CreateStringValue(result, value)
            result.SetValueUnsafe(DirectCast(typedCellValue, CellValueBase))

            If Not String.IsNullOrEmpty(typeName) Then
                SetType(result, typeName)
            End If

            UpdateReferences(result, False)

            Return result
        End Function


#Region "String list"

        ''' <summary>
        ''' Picks a string by index rather than by text and accepts only String columns, not Mixed
        ''' ones.
        ''' </summary>
        Public Function AddStringCellWithIndex(key As ColumnKey, index As Integer) As Cell

            Dim typedCellValue As CellValues.StringValue
            Dim cell As Cell
            Dim newCell As Cell
            Dim column As ColumnBase = Nothing
            Dim result As Cell = Nothing

            column = Parent.Item(key.Value)

            If column.ColumnType <> ColumnType.String Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(23340), String),
                    column.ColumnType))

            End If

            If column.AggregationType <> AggregationType.Single Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(20128), String), column.AggregationType.ToString()))

            End If

            cell = Item(column.Key)

            ' The current value is DirectCast to StringValue, which throws if the cell holds
            ' another value type. Example: the cell holds index 5 and index 5 is requested, so
            ' that cell is returned unchanged.
            If cell.ValueStatus = CellStatus.Available AndAlso
                DirectCast(cell.Value, CellValues.StringValue).Index = index Then

                result = cell

            Else

                newCell = New Cell(Parent, column)

                typedCellValue = DirectCast(model.Cube.Items.RawCollection, CellUpdates.CellRemover).CreateStringValueAt(newCell, index)

                ' CreateStringValueAt can return Nothing; the new cell is then dropped without
                ' UpdateReferences and the method returns Nothing, so callers must allow for a
                ' Nothing result.
                If typedCellValue IsNot Nothing Then

                    newCell.SetValueUnsafe(DirectCast(typedCellValue, CellValueBase))
                    UpdateReferences(newCell, True)
                    result = newCell

                Else

                    result = Nothing

                End If

            End If

            Return result
        End Function

        ''' <summary>
        ''' No Nothing test here: whatever CreateStringValueAt returns is set on the cell, which is
        ''' always returned.
        ''' </summary>
        Public Function AddStringCellWithIndexUnsafe(column As ColumnBase, ByVal index As Integer) As Cell

            Dim typedCellValue As CellValues.StringValue
            Dim result As Cell = New Cell(Parent, column)

            typedCellValue = DirectCast(model.Cube.Items.RawCollection, CellUpdates.CellRemover).CreateStringValueAt(result, index)
            result.SetValueUnsafe(DirectCast(typedCellValue, CellValueBase))
            UpdateReferences(result, False)

            Return result
        End Function

        Public Function Add(key As ColumnKey, value As StringValueList) As Cell

            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' A string list is accepted only by a String or Mixed column with List aggregation; any
        ''' other aggregation throws.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As StringValueList, typeName As String) As Cell

            Dim column As ColumnBase = Nothing
            Dim result As Cell = Nothing

            If value Is Nothing Then

                Throw New ArgumentException(DirectCast(GetResourceString(20480), String))

            Else

                column = Parent.Item(key.Value)

            End If

            If Not (column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed) Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(23520), String), column.ColumnType))

            End If

            If column.AggregationType = AggregationType.List Then

                result = New Cell(value, Parent, column)

            Else

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(20844), String), column.AggregationType.ToString()))

            End If

            If Not String.IsNullOrEmpty(typeName) Then

                SetType(result, typeName)

            End If

            ' No comparison with an existing cell: each call builds and registers a new cell.
            UpdateReferences(result, True)

            Return result
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As StringValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Wraps the list in a new cell with no column or aggregation checks.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As StringValueList, typeName As String) As Cell

            Dim result As Cell

            result = New Cell(value, Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then

                SetType(result, typeName)

            End If

            UpdateReferences(result, False)

            Return result
        End Function

#End Region

        ''' <summary>
        ''' Forwards with a Nothing type name, so no type is set.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As DateValue) As Cell
            Return Add(key, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As DateValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Builds a date cell for the given column without checking its ColumnType or
        ''' AggregationType.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As DateValue, typeName As String) As Cell

            Dim result As Cell

            result = New Cell(value, Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then

                SetType(result, typeName)

            End If

            UpdateReferences(result, False)

            Return result
        End Function

        ''' <summary>
        ''' Accepts Date or Mixed columns with Single aggregation and throws on a null value before
        ''' the column is looked up.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As DateValue, typeName As String) As Cell

            Dim column As ColumnBase = Nothing
            Dim result As Cell

            If value Is Nothing Then

                Throw New ArgumentException(DirectCast(GetResourceString(20480), String))

            End If

            column = Parent.Item(key.Value)

            If Not (column.ColumnType = ColumnType.Date Or column.ColumnType = ColumnType.Mixed) Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(23728), String), column.ColumnType))

            End If

            If column.AggregationType = AggregationType.Single Then

                result = New Cell(value, Parent, column)

            Else

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(20128), String), column.AggregationType.ToString()))

            End If

            If Not String.IsNullOrEmpty(typeName) Then

                SetType(result, typeName)

            End If

            ' Every successful call registers its new cell with True; dates are not compared with
            ' the current value.
            UpdateReferences(result, True)

            Return result
        End Function

        Public Function Add(key As ColumnKey, value As DateTimeValue) As Cell

            Return Add(key, value, Nothing)
        End Function

        Public Function AddUnsafe(column As ColumnBase, value As DateTimeValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Same checks as the DateValue overload, except that DateTime columns are accepted in
        ''' place of Date ones, alongside Mixed.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As DateTimeValue, typeName As String) As Cell

            Dim column As ColumnBase = Nothing
            Dim result As Cell

            If value Is Nothing Then

                Throw New ArgumentException(DirectCast(GetResourceString(20480), String))

            Else

                column = Parent.Item(key.Value)

            End If

            If Not (column.ColumnType = ColumnType.DateTime Or column.ColumnType = ColumnType.Mixed) Then

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(23898), String),
                                  column.ColumnType))

            End If

            If column.AggregationType = AggregationType.Single Then

                result = New Cell(value, Parent, column)

            Else

                Throw New ArgumentException(
                    String.Format(DirectCast(GetResourceString(20128), String), column.AggregationType.ToString()))

            End If

            If Not String.IsNullOrEmpty(typeName) Then

                SetType(result, typeName)

            End If

            UpdateReferences(result, True)

            Return result
        End Function

    End Class

End Namespace
