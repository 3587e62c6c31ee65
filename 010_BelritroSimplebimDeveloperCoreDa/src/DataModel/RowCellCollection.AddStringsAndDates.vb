Option Explicit On
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Non-Strict Unsafe Add"

        ''' <summary>
        ''' Add new <paramref name="column"/> + <paramref name="value"/> combination, without checking if already exists. 
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As ReferenceValueList, ByVal typeName As String) As Cell
            Dim result As Cell

            Dim cellCollection As ReferenceValueList

            ' A column whose ListType is 0 takes the list as given. Otherwise a list with a
            ' different list type is converted to the column's type before it is bound, so
            ' the cell always holds the column's list type.
            If column.ListType <> ListType.Unknown AndAlso value.ListType <> column.ListType Then
                cellCollection = value.Clone(column.ListType)
            Else
                cellCollection = value
            End If

            ' The list is bound to this row's parent and the column before the cell wraps it. If
            ' the list was converted, the converted copy is bound and the caller's list is not.
            cellCollection.AssignBacklinks(Me.Parent, column)
            result = New Cell(cellCollection, Me.Parent, column)

            ' The typeName is applied only when it is non-empty. Nothing or an empty string keeps
            ' the cell's default TypeName.
            If Not String.IsNullOrEmpty(typeName) Then
                result.SetTypeName(typeName)
            End If

            ' The checked Add methods pass True to AddCellInternal and the AddUnsafe methods pass
            ' False. Keep that pairing when adding overloads.
            SetCell(result, False)

            Return result
        End Function

#End Region


#Region "Add Strings and related methods"

        ''' <summary>
        ''' Adds value of type string to the row (to a cell with <see cref="AggregationType.Single"/> or <see cref="ColumnType.String"/>), if an available cell with the same value exists, it is returned.
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">String</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As String) As Cell
            ' A Nothing typeName leaves a new cell's TypeName at its default, but it clears the
            ' TypeName of a reused cell.
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds value of type string to the row (to a cell with <see cref="AggregationType.Single"/> or <see cref="ColumnType.String"/>), if an available cell with the same value exists, it is returned.
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">String</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As String, ByVal typeName As String) As Cell
            Dim collection As [Cell]
            Dim Column As ColumnBase = Nothing

            ' Nothing is rejected, but an empty string passes and goes to the string cache like
            ' any other text.
            If value Is Nothing Then Throw New ArgumentException("[AddCell exception]: value is Nothing")

            Column = Me.PreCheckAddCell(key.Value)

            ' Mixed columns accept strings as well as String columns. The index-based overload
            ' accepts String columns only.
            If Not (Column.ColumnType = ColumnType.String Or Column.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"[CellSetExeptionWrongColumnCtype]: Column type is : {Column.ColumnType}")

            ' Only single-value columns take a plain string. List columns need the StringValueList
            ' overload.
            Select Case Column.AggregationType

                Case AggregationType.Single
                    collection = Me.Item(Column.Key)

                Case Else
                    Throw New ArgumentException($"[AddCellLockProgrammatically exception]: Column with {Column.AggregationType.ToString()} list aggregation type")
            End Select

            ' Reuse needs three things: the existing single cell is Available, it holds a
            ' StringValue, and that value equals the new text. If any of these fails, a new cell
            ' is built and added instead.
            If collection.Status = CellStatus.Available AndAlso TypeOf collection.Value Is StringValue Then ' reuse the existing cell with the same value

                Dim strValueOriginal = CType(collection.Value, StringValue)

                If strValueOriginal.Value = value Then

                    ' A reused cell always has its TypeName overwritten, and Nothing or an empty
                    ' typeName clears it to String.Empty. A new cell keeps its default TypeName
                    ' when typeName is empty, so the two paths differ for an empty typeName.
                    If String.IsNullOrEmpty(typeName) Then
                        collection.SetTypeName(String.Empty)
                    Else
                        collection.SetTypeName(typeName)
                    End If

                    Return collection

                End If

            End If

            ' When the text differs from the existing cell, a new cell is built rather than the
            ' old one being edited in place.
            collection = New [Cell](Me.Parent, Column)

            ' The StringValue carries the text's key in the cube's shared string table, which is
            ' what the memory-stream tables store.
            Dim strValue As StringValue = New StringValue(value) With {.Index = Me.Parent.Table.Cube.GetStringKey(value)}

            collection.SetValue(CType(strValue, CellValueBase))

            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, True)

            Return collection

        End Function

        ''' <summary>
        ''' Adds value of type string to the row (to a cell with <see cref="AggregationType.Single"/> or <see cref="ColumnType.String"/>), without checking if a cell already exists.
        ''' </summary>
        ''' <param name="column">Column object</param>
        ''' <param name="value">String</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As String) As Cell
            ' A Nothing typeName leaves the new cell's TypeName at its default.
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds value of type string to the row (to a cell with <see cref="AggregationType.Single"/> or <see cref="ColumnType.String"/>), without checking if a cell already exists.
        ''' </summary>
        ''' <param name="column">Column object</param>
        ''' <param name="value">String</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As String, ByVal typeName As String) As Cell
            Dim collection As [Cell]

            ' No data type, aggregation or Nothing check is done here, unlike Add. The caller must
            ' pass a single-value column that accepts strings.
            collection = New [Cell](Me.Parent, column)
            Dim strValue As StringValue = New StringValue(value) With {.Index = Me.Parent.Table.Cube.GetStringKey(value)}

            collection.SetValue(CType(strValue, CellValueBase))

            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, False)

            Return collection
        End Function

        ''' <summary>
        ''' Adds a string value, given by its index in the string cache, to the row (to a cell with <see cref="AggregationType.Single"/> and <see cref="ColumnType.String"/>), if an available cell with the same index exists, it is returned.
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="index">Index of the string value</param>
        ''' <returns>The altered <see cref="Cell"/>, or Nothing if no string value has the index.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddStringCellWithIndex(ByVal key As ColumnKey, ByVal index As Integer) As Cell
            Dim collection As [Cell]
            Dim Column = Me.PreCheckAddCell(key.Value)

            ' Index-based adds are stricter than Add: a Mixed column is rejected here.
            If Column.ColumnType <> ColumnType.String Then Throw New ArgumentException($"[AddCell exception]: Column type is not String: {Column.ColumnType}")

            Select Case Column.AggregationType

                Case AggregationType.Single
                    collection = Me.Item(Column.Key)

                Case Else
                    Throw New ArgumentException($"[AddCellLockProgrammatically exception]: Column with {Column.AggregationType.ToString()} list aggregation type")
            End Select

            ' Reuse here compares only the string-table index, not the text. This overload takes
            ' no typeName, so a reused cell keeps its TypeName.
            If collection.Status = CellStatus.Available AndAlso CType(collection.Value, StringValue).Index = index Then
                Return collection
            End If

            ' The cell is created before the index lookup because the cache lookup takes the cell.
            ' If the lookup fails, this cell is dropped without being added to the row.
            collection = New [Cell](Me.Parent, Column)

            Dim strValue As StringValue = New StringValue(Me.Parent.Table.Cube.GetStringValue(index)) With {.Index = index}

            ' An index with no string value returns Nothing and leaves the row unchanged, so
            ' callers must check the result.
            If strValue Is Nothing Then
                Return Nothing
            End If

            collection.SetValue(CType(strValue, CellValueBase))

            SetCell(collection, True)

            Return collection
        End Function

        ''' <summary>
        ''' Adds a string value, given by its index in the string cache, to the row, without checking if a cell already exists.
        ''' </summary>
        ''' <param name="column">Column object</param>
        ''' <param name="index">Index of the string value</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddStringCellWithIndexUnsafe(ByVal column As ColumnBase, ByVal index As Integer) As Cell
            Dim collection As [Cell]

            collection = New [Cell](Me.Parent, column)
            ' Unlike AddStringCellWithIndex, the lookup result is not checked before it is applied
            ' to the cell.
            Dim strValue As StringValue = New StringValue(Me.Parent.Table.Cube.GetStringValue(index)) With {.Index = index}

            collection.SetValue(CType(strValue, CellValueBase))

            SetCell(collection, False)

            Return collection
        End Function

#End Region


#Region "String indexer and related methods"

        ''' <summary>
        ''' Adds a new <see cref="Cell"/> with a <see cref="StringValueList"/> to the row.
        ''' </summary>
        ''' <param name="key">ColumnKey object, accessing an additional property of type <see cref="StringValueList"/></param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As StringValueList) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Cell"/> with a <see cref="StringValueList"/> to the row.
        ''' </summary>
        ''' <param name="key">ColumnKey object, accessing an additional property of type <see cref="StringValueList"/></param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As StringValueList, ByVal typeName As String) As Cell
            Dim collection As [Cell]
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then Throw New ArgumentException("[AddCell exception]: value is Nothing")

            Column = Me.PreCheckAddCell(key.Value)

            If Not (Column.ColumnType = ColumnType.String Or Column.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException("Changing a cell property of a column that is not of typeserror.")

            Select Case Column.AggregationType
                ' A StringValueList is accepted only for List aggregation. There is no reuse
                ' check, so every call builds and adds a new cell.
                Case AggregationType.List
                    ' The list goes straight into the cell without passing through the string
                    ' cache.
                    collection = New Cell(value, Me.Parent, Column)

                Case Else
                    Throw New ArgumentException($"[AddCell exception]: Column with {Column.AggregationType.ToString()} aggregation type is not a list column")
            End Select


            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, True)

            Return collection

        End Function

        ''' <summary>
        ''' Adds a new <see cref="Cell"/> with a <see cref="StringValueList"/> to the row, without checking if a cell already exists.
        ''' </summary>
        ''' <param name="column">Column object, allowing the access to its <see cref="ColumnBase.Key"/> <br/>
        ''' and an additional property of type <see cref="StringValueList"/>
        ''' </param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As StringValueList) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Cell"/> with a <see cref="StringValueList"/> to the row, without checking if a cell already exists.
        ''' </summary>
        ''' <param name="column">Column object, allowing the access to its <see cref="ColumnBase.Key"/> <br/>
        ''' and an additional property of type <see cref="StringValueList"/>
        ''' </param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As StringValueList, ByVal typeName As String) As Cell
            Dim collection As [Cell]
            ' Neither the column's aggregation nor its data type is checked. The list is wrapped
            ' as given.
            collection = New Cell(value, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If
            SetCell(collection, False)
            Return collection
        End Function

#End Region


#Region "Date methods and properties"

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateValue"/> to the row 
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">DateValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As DateValue) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateValue"/> to the row 
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">DateValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As DateValue, ByVal typeName As String) As Cell
            Dim collection As [Cell]
            Dim associatedColumn As ColumnBase = Nothing

            If value Is Nothing Then Throw New ArgumentException("[AddCell exception]: value is Nothing")

            associatedColumn = Me.PreCheckAddCell(key.Value)

            ' Date and Mixed columns are accepted. There is no reuse of an existing cell, so each
            ' call adds a new one.
            If Not (associatedColumn.ColumnType = ColumnType.Date Or associatedColumn.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"Range configuration error; Column type is : {associatedColumn.ColumnType}")

            Select Case associatedColumn.AggregationType
                Case AggregationType.Single
                    collection = New [Cell](value, Me.Parent, associatedColumn)

                Case Else
                    Throw New ArgumentException($"[AddCellLockProgrammatically exception]: Column with {associatedColumn.AggregationType.ToString()} list aggregation type")
            End Select

            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, True)

            Return collection

        End Function

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateValue"/> to the row 
        ''' </summary>
        ''' <param name="column">ColumnKey object, allowing the access to its <see cref="ColumnBase.Key"/> </param>
        ''' <param name="value">DateValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As DateValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateValue"/> to the row 
        ''' </summary>
        ''' <param name="column">ColumnKey object, allowing the access to its <see cref="ColumnBase.Key"/> </param>
        ''' <param name="value">DateValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As DateValue, ByVal typeName As String) As Cell

            Dim collection As [Cell]

            ' No type or aggregation check is made and value is not tested for Nothing. The caller
            ' must match the value to the column.
            collection = New Cell(value, Me.Parent, column)

            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, False)

            Return collection

        End Function

#End Region


#Region "DateTime methods and properties"

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateTimeValue"/> to the row.
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">DateTimeValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As DateTimeValue) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateTimeValue"/> to the row.
        ''' </summary>
        ''' <param name="key">ColumnKey object</param>
        ''' <param name="value">DateTimeValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add(ByVal key As ColumnKey, ByVal value As DateTimeValue, ByVal typeName As String) As Cell

            Dim collection As [Cell]
            Dim Column As ColumnBase = Nothing

            If value Is Nothing Then Throw New ArgumentException("[AddCell exception]: value is Nothing")

            Column = Me.PreCheckAddCell(key.Value)

            ' DateTime and Mixed columns are accepted. A Date column is rejected here, so dates
            ' and timestamps are not interchangeable.
            If Not (Column.ColumnType = ColumnType.DateTime Or Column.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"Range configuration error; Column type is:  {Column.ColumnType}")

            Select Case Column.AggregationType
                ' Only single-value columns hold a timestamp. Any other aggregation throws before
                ' a cell is built.
                Case AggregationType.Single
                    collection = New [Cell](value, Me.Parent, Column)

                Case Else
                    Throw New ArgumentException($"[AddCellLockProgrammatically exception]: Column with {Column.AggregationType.ToString()} list aggregation type")
            End Select

            If Not String.IsNullOrEmpty(typeName) Then
                collection.SetTypeName(typeName)
            End If

            SetCell(collection, True)

            Return collection


        End Function

        ''' <summary>
        ''' Adds and sets the value of type <see cref="DateTimeValue"/> to the row.
        ''' </summary>
        ''' <param name="column">Column object, allowing the access to its <see cref="ColumnBase.Key"/></param>
        ''' <param name="value">DateTimeValue</param>
        ''' <returns>The altered <see cref="Cell"/>.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As DateTimeValue) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function


#End Region

    End Class

End Namespace
