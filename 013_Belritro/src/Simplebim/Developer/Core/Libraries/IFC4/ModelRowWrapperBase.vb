' Wraps one row of a data-cube table and exposes typed, protected get and set helpers that derived
' IFC4 wrappers use to read and write that row's property cells. Every helper follows the same
' path: it resolves a property name to an identity through the cube's identity map, resolves that
' identity to a column of the row's own table, then reads, writes or removes the row's cell under
' that column key. Readers treat any cell whose status is not Value as empty and return Nothing, a
' default or a new empty list. Setters check the column's type and its single or list aggregation
' before writing, and clear the cell instead of storing Nothing or an empty list. Once the wrapper
' is released or its row is disposed, every helper except the Row property throws
' ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4

  Public MustInherit Class ModelRowWrapperBase
    Implements IEquatable(Of ModelRowWrapperBase)

    ''' <summary>
    ''' The only state the wrapper keeps. It stays Nothing after the protected constructor until
    ''' SetTable runs, and it is set to Nothing again by Release and Delete.
    ''' </summary>
    Private _row As Row

    ''' <summary>
    ''' Leaves _row as Nothing, so the wrapper counts as released until a derived constructor calls
    ''' SetTable.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' An invalid row key means a new row is appended to the table; a valid key looks up the
    ''' existing row with that key.
    ''' </summary>
    Public Sub New(table As Table, rowKey As RowKey)
      If rowKey.IsValid Then
        _row = table.Rows(rowKey)
      Else
        _row = table.Rows.Add()
      End If
    End Sub

    ''' <summary>
    ''' With singleton True, the table's single row is reused; otherwise a new row is appended.
    ''' </summary>
    Public Sub New(table As Table, singleton As Boolean)
      SetTable(table, singleton)
    End Sub

    Public Sub New(row As Row)
      _row = row
    End Sub

    ''' <summary>
    ''' Resolves the reference through the model helper and throws ArgumentException if it does not
    ''' lead to a row, so a wrapper built this way always starts with a row.
    ''' </summary>
    Public Sub New(rowReference As ReferenceValue, model As Model)
      If (Not model.Helper.TryGetTableRow(rowReference, _row)) Then
        Throw New ArgumentException("Unable to retrieve row from reference.", NameOf(rowReference))
      End If
    End Sub

    Protected Sub SetTable(table As Table, Optional singleton As Boolean = False)
      ' Only a table with exactly one row is reused. With singleton True and zero rows, or with
      ' two rows, a new row is added, so the second case leaves three rows.
      If (singleton AndAlso table.Rows.Count = 1) Then
        _row = table.Rows.First
      Else
        _row = table.Rows.Add
      End If
    End Sub

    ''' <summary>
    ''' Unlike Table, Model and Cube, this does not validate, so after Release it returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Public ReadOnly Property Row As Row
      Get
        Return _row
      End Get
    End Property

    Public ReadOnly Property Table As Table
      Get
        ValidateRow()
        Return _row.Table
      End Get
    End Property

    Public ReadOnly Property Model As Model
      Get
        ValidateRow()
        Return _row.Model
      End Get
    End Property

    Public ReadOnly Property Cube As Cube
      Get
        ValidateRow()
        Return _row.Model.Cube
      End Get
    End Property

    ''' <summary>
    ''' Resolves the identity by its name. The IdentityKey overload below resolves it by key. Both
    ''' overloads throw on an unknown identity before the shared overload runs.
    ''' </summary>
    Protected Function ClearPropertyValue(identityKey As String) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=identityKey)
      Return ClearPropertyValue(identity)
    End Function

    Protected Function ClearPropertyValue(key As IdentityKey) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityKey:=key)
      Return ClearPropertyValue(identity)
    End Function

    ''' <summary>
    ''' Returns False for a Nothing identity; otherwise it returns whatever Cells.Remove reports for
    ''' the column key.
    ''' </summary>
    Protected Function ClearPropertyValue(identity As IdentityBase) As Boolean
      ValidateRow()
      If (identity Is Nothing) Then
        Return False
      End If
      Dim column As ColumnBase = GetPropertyColumn(identity)
      If (column Is Nothing) Then
        Return False
      End If
      Return _row.Cells.Remove(column.Key)
    End Function

    ''' <summary>
    ''' Does not check the column type, so a cell that holds a value of another kind fails the
    ''' DirectCast with InvalidCastException.
    ''' </summary>
    Protected Function GetBooleanValue(key As String) As Boolean?
      ValidateRow()
      'This function will not check for the 'Updated' cell values.
      'If 'ExternalReference' cell values are provided, they will be returned.
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return Nothing
      End If
      Return DirectCast(cell.Value, BooleanValue).Value
    End Function

    ''' <summary>
    ''' An empty cell yields the given default. For example, GetBooleanValue(key, True) returns True
    ''' when nothing is stored.
    ''' </summary>
    Protected Function GetBooleanValue(key As String, [default] As Boolean) As Boolean
      ValidateRow()
      Dim value As Boolean? = GetBooleanValue(key)
      If (value.HasValue) Then
        Return value.Value
      Else
        Return [default]
      End If
    End Function

    ''' <summary>
    ''' Returns True only when the stored state changes: the value is written, or an existing value
    ''' is cleared. Because the type and aggregation checks come first, passing Nothing for a column
    ''' that is not a single boolean throws instead of clearing.
    ''' </summary>
    Protected Function SetBooleanValueIfChanged(key As String, value As Boolean?) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only boolean properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Boolean) Then
        Throw New ArgumentException("This function can only be used for property columns of boolean-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      ' Nothing means "no value": the cell is removed only if it currently holds a value, so
      ' clearing an already empty property reports False.
      If (Not value.HasValue) Then
        Dim cell As Cell = _row.Cells(column.Key)
        If (cell.Status = CellStatus.Value) Then
          ClearPropertyValue(key)
          Return True
        Else
          Return False
        End If
      End If

      ' Skipping the write when the value is equal avoids touching the cell. For example, a stored
      ' True and a new True returns False, while a stored False and a new True writes and returns
      ' True.
      Dim otherCell As Cell = _row.Cells(column.Key)
      If (otherCell.Status = CellStatus.Value) Then
        Dim otherValue As Boolean = DirectCast(otherCell.Value, BooleanValue).Value
        If (otherValue = value) Then
          Return False
        End If
      End If
      _row.Cells.Add(column.Key, value.Value)
      Return True
    End Function

    ''' <summary>
    ''' Reads a single double. As with the boolean reader, the column type is not checked and a
    ''' mismatched cell value throws on the cast.
    ''' </summary>
    Protected Function GetDoubleValue(key As String) As Double?
      ValidateRow()
      'This function will not check for the 'Updated' cell values.
      'If 'ExternalReference' cell values are provided, they will be returned.
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return Nothing
      End If
      Return DirectCast(cell.Value, DoubleValue).Value
    End Function

    ''' <summary>
    ''' Returns the given default in place of Nothing. For example, GetDoubleValue(key, 0) returns 0
    ''' for an empty cell.
    ''' </summary>
    Protected Function GetDoubleValue(key As String, [default] As Double) As Double
      ValidateRow()
      Dim value As Double? = GetDoubleValue(key)
      If (value.HasValue) Then
        Return value.Value
      Else
        Return [default]
      End If
    End Function

    ''' <summary>
    ''' Copies the stored items into a new list, so a caller can change the result without changing
    ''' the cell. An empty cell gives an empty list, never Nothing.
    ''' </summary>
    Protected Function GetDoubleValueList(key As String) As List(Of Double)
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return New List(Of Double)
      End If
      Dim doubleValueList As DoubleValueList = DirectCast(cell.Value, DoubleValueList)
      Return New List(Of Double)(doubleValueList.Items)
    End Function

    ''' <summary>
    ''' Unwraps the numeric part of the stored MeasureValue, so the caller gets a plain double.
    ''' </summary>
    Protected Function GetMeasureValue(key As String) As Double?
      ValidateRow()
      'This function will not check for the 'Updated' cell values.
      'If 'ExternalReference' cell values are provided, they will be returned.
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return Nothing
      End If
      Return DirectCast(cell.Value, MeasureValue).Value
    End Function

    Protected Function GetMeasureValue(key As String, [default] As Double) As Double
      ValidateRow()
      Dim value As Double? = GetMeasureValue(key)
      If (value.HasValue) Then
        Return value.Value
      Else
        Return [default]
      End If
    End Function

    ''' <summary>
    ''' Each MeasureValue item is unwrapped into its double, so the result has as many entries as
    ''' the stored list and keeps their order.
    ''' </summary>
    Protected Function GetMeasureValueList(key As String) As List(Of Double)
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return New List(Of Double)
      End If
      Dim measureValueList As MeasureValueList = DirectCast(cell.Value, MeasureValueList)
      Dim returnList As New List(Of Double)
      For Each item As MeasureValue In measureValueList.Items
        returnList.Add(item.Value)
      Next
      Return returnList
    End Function

    ''' <summary>
    ''' Follows the same change-detection rules as SetBooleanValueIfChanged. The comparison is exact
    ''' double equality, so 2.5 against a stored 2.5 returns False, while any difference, however
    ''' small, writes the new value.
    ''' </summary>
    Protected Function SetDoubleValueIfChanged(key As String, value As Double?) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only value properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Double) Then
        Throw New ArgumentException("This function can only be used for property columns of value-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      If (Not value.HasValue) Then
        Dim cell As Cell = _row.Cells(column.Key)
        If (cell.Status = CellStatus.Value) Then
          ClearPropertyValue(key)
          Return True
        Else
          Return False
        End If
      End If

      Dim otherCell As Cell = _row.Cells(column.Key)
      If (otherCell.Status = CellStatus.Value) Then
        Dim otherValue As Double = DirectCast(otherCell.Value, DoubleValue).Value
        If (otherValue = value) Then
          Return False
        End If
      End If
      _row.Cells.Add(column.Key, value.Value)
      Return True
    End Function

    ''' <summary>
    ''' Works like SetDoubleValueIfChanged but requires a measure-typed column. It compares against
    ''' the numeric part of the stored MeasureValue and stores the new value wrapped in a
    ''' MeasureValue.
    ''' </summary>
    Protected Function SetMeasureValueIfChanged(key As String, value As Double?) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only measure properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.MeasureValue) Then
        Throw New ArgumentException("This function can only be used for property columns of measure-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      If (Not value.HasValue) Then
        Dim cell As Cell = _row.Cells(column.Key)
        If (cell.Status = CellStatus.Value) Then
          ClearPropertyValue(key)
          Return True
        Else
          Return False
        End If
      End If

      Dim otherCell As Cell = _row.Cells(column.Key)
      If (otherCell.Status = CellStatus.Value) Then
        Dim otherValue As Double = DirectCast(otherCell.Value, MeasureValue).Value
        If (otherValue = value) Then
          Return False
        End If
      End If
      _row.Cells.Add(column.Key, New MeasureValue(value.Value))
      Return True
    End Function

    ''' <summary>
    ''' Nothing or an empty list clears the cell before any column checks, so this can clear a
    ''' column of any type without throwing. A non-empty list replaces the whole stored list; it
    ''' does not append to it.
    ''' </summary>
    Protected Sub SetDoubleValueList(key As String, items As List(Of Double))
      ValidateRow()
      If (items Is Nothing OrElse items.Count = 0) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only value properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Double) Then
        Throw New ArgumentException("This function can only be used for property columns of value-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.List) Then
        Throw New ArgumentException("This function can only be used for property columns of 'list'-type. Column: " & column.AggregationType.ToString)
      End If

      ' The items are copied into a new value list sized to the input, so later changes to the
      ' caller's list do not reach the cell.
      Dim list As DoubleValueList = New DoubleValueList(items.Count)
      For Each item As Double In items
        list.AddItem(item)
      Next
      _row.Cells.Add(column.Key, list)
    End Sub

    ''' <summary>
    ''' Same clearing and replacing rules as SetDoubleValueList, but the items are stored as a
    ''' measure-value list in a measure-typed column.
    ''' </summary>
    Protected Sub SetMeasureValueList(key As String, items As List(Of Double))
      ValidateRow()
      If (items Is Nothing OrElse items.Count = 0) Then
        ClearPropertyValue(key)
        Return
      End If
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only measure properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.MeasureValue) Then
        Throw New ArgumentException("This function can only be used for property columns of measure-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.List) Then
        Throw New ArgumentException("This function can only be used for property columns of 'list'-type. Column: " & column.AggregationType.ToString)
      End If

      Dim list As MeasureValueList = New MeasureValueList(items.Count)
      For Each item As Double In items
        list.AddItem(item)
      Next
      _row.Cells.Add(column.Key, list)
    End Sub

    ''' <summary>
    ''' Reads from this wrapper's own row with no default, so an empty cell gives Nothing.
    ''' </summary>
    Protected Function GetIntegerValue(key As String) As Integer?
      Return GetIntegerValue(key, _row)
    End Function

    Protected Function GetIntegerValue(key As String, [default] As Integer?) As Integer?
      Return GetIntegerValue(key, _row, [default])
    End Function

    ''' <summary>
    ''' Allows reading another row. The column is still resolved on this wrapper's table, and its
    ''' key is then used to index the passed row's cells.
    ''' </summary>
    Protected Function GetIntegerValue(key As String, row As Row) As Integer?
      Return GetIntegerValue(key, row, Nothing)
    End Function

    ''' <summary>
    ''' ValidateRow checks only this wrapper's row, not the passed one. An empty cell returns the
    ''' default, which may itself be Nothing.
    ''' </summary>
    Protected Function GetIntegerValue(key As String, row As Row, [default] As Integer?) As Integer?
      ValidateRow()
      'This function will not check for the 'Updated' or 'ExternalReference' cell values.
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return [default]
      End If
      Return DirectCast(cell.Value, IntegerValue).Value
    End Function

    ''' <summary>
    ''' Same rules as SetBooleanValueIfChanged, applied to single integer columns. For example, a
    ''' stored 4 and a new 4 returns False with no write.
    ''' </summary>
    Protected Function SetIntegerValueIfChanged(key As String, value As Integer?) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only integer properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Integer) Then
        Throw New ArgumentException("This function can only be used for property columns of integer-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      If (Not value.HasValue) Then
        Dim cell As Cell = _row.Cells(column.Key)
        If (cell.Status = CellStatus.Value) Then
          ClearPropertyValue(key)
          Return True
        Else
          Return False
        End If
      End If

      Dim otherCell As Cell = _row.Cells(column.Key)
      If (otherCell.Status = CellStatus.Value) Then
        Dim otherValue As Integer = DirectCast(otherCell.Value, IntegerValue).Value
        If (otherValue = value) Then
          Return False
        End If
      End If
      _row.Cells.Add(column.Key, value.Value)
      Return True
    End Function

    ''' <summary>
    ''' Returns a copy of the stored integers, or an empty list when the cell holds no value.
    ''' </summary>
    Protected Function GetIntegerValueList(key As String) As List(Of Integer)
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return New List(Of Integer)
      End If
      Dim values As IntegerValueList = DirectCast(cell.Value, IntegerValueList)
      Return New List(Of Integer)(values.Items)
    End Function

    ''' <summary>
    ''' Nothing or an empty list clears the cell without checking the column. Any other list must
    ''' target an integer list column and replaces the stored list.
    ''' </summary>
    Protected Sub SetIntegerValueList(key As String, items As List(Of Integer))
      ValidateRow()
      If (items Is Nothing OrElse items.Count = 0) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only integer properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Integer) Then
        Throw New ArgumentException("This function can only be used for property columns of integer-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.List) Then
        Throw New ArgumentException("This function can only be used for property columns of 'list'-type. Column: " & column.AggregationType.ToString)
      End If

      Dim list As IntegerValueList = New IntegerValueList(items.Count)
      For Each item As Integer In items
        list.AddItem(item)
      Next
      _row.Cells.Add(column.Key, list)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty cell, because the default passed on is Nothing.
    ''' </summary>
    Protected Function GetStringValue(key As String) As String
      Return GetStringValue(key, Nothing)
    End Function

    Protected Function GetStringValue(key As String, [default] As String) As String
      ' The default is substituted only for Nothing. A stored value is returned unchanged.
      Dim value As String = GetStringValue(_row, key)
      If (value Is Nothing) Then
        Return [default]
      Else
        Return value
      End If
    End Function

    ''' <summary>
    ''' Public and takes the row first, unlike the protected readers. The column comes from this
    ''' wrapper's table, and the cell is read from the passed row.
    ''' </summary>
    Public Function GetStringValue(row As Row, key As String) As String
      ValidateRow()
      'This function will not check for the 'Updated' or 'ExternalReference' cell values.
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return Nothing
      End If
      Return DirectCast(cell.Value, StringValue).Value
    End Function


    ''' <summary>
    ''' An empty string is treated the same as Nothing. For example, passing "" when "A" is stored
    ''' removes the cell and returns True, so an empty string is never stored as a value.
    ''' </summary>
    Protected Function SetStringValueIfChanged(key As String, value As String) As Boolean
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only string properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.String) Then
        Throw New ArgumentException("This function can only be used for property columns of string-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      If (String.IsNullOrEmpty(value)) Then
        Dim cell As Cell = _row.Cells(column.Key)
        If (cell.Status = CellStatus.Value) Then
          ClearPropertyValue(key)
          Return True
        Else
          Return False
        End If
      End If

      Dim otherCell As Cell = _row.Cells(column.Key)
      If (otherCell.Status = CellStatus.Value) Then
        Dim otherValue As String = DirectCast(otherCell.Value, StringValue).Value
        ' The comparison uses VB string equality, so a stored "A" and a new "A" returns False with
        ' no write.
        If (otherValue = value) Then
          Return False
        End If
      End If
      _row.Cells.Add(column.Key, value)
      Return True
    End Function

    ''' <summary>
    ''' An empty cell gives an empty list rather than Nothing.
    ''' </summary>
    Protected Function GetStringValueList(key As String) As List(Of String)
      ValidateRow()

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return New List(Of String)
      End If
      Return New List(Of String)(DirectCast(cell.Value, StringValueList).Items)     'Copy the list in order to avoid a modification of our list.
    End Function

    ''' <summary>
    ''' Nothing or an empty list clears the cell before the column checks. Otherwise the strings are
    ''' copied into a new StringValueList that replaces the stored one.
    ''' </summary>
    Protected Sub SetStringValueList(key As String, value As List(Of String))
      ValidateRow()
      If (value Is Nothing OrElse value.Count = 0) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only string properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.String) Then
        Throw New ArgumentException("This function can only be used for property columns of string-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.List) Then
        Throw New ArgumentException("This function can only be used for property columns of 'list'-type. Column: " & column.AggregationType.ToString)
      End If

      Dim list As StringValueList = New StringValueList(value.Count)
      For Each item As String In value
        list.AddItem(item)
      Next
      _row.Cells.Add(column.Key, list)
    End Sub

    ''' <summary>
    ''' Returns Nothing in two cases: the cell is empty, or the stored reference cannot be resolved
    ''' to a row through the model helper. Callers cannot tell these two cases apart.
    ''' </summary>
    Protected Function GetReferencedRow(key As String) As Row
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        Return Nothing
      End If
      Dim reference As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
      Dim refRow As Row = Nothing
      If (Not Model.Helper.TryGetTableRow(reference, refRow)) Then
        Return Nothing
      Else
        Return refRow
      End If
    End Function

    ''' <summary>
    ''' Forwards the wrapped row. A released wrapper's Row is Nothing, so passing one clears the
    ''' property.
    ''' </summary>
    Protected Sub SetReferencedRow(key As String, value As ModelRowWrapperBase)
      SetReferencedRow(key, value.Row)
    End Sub

    ''' <summary>
    ''' Nothing clears the cell without a column check. Otherwise the row's Reference is stored in a
    ''' single reference column, replacing any earlier reference.
    ''' </summary>
    Protected Sub SetReferencedRow(key As String, value As Row)
      ValidateRow()
      If (value Is Nothing) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only reference properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Reference) Then
        Throw New ArgumentException("This function can only be used for property columns of reference-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.Single) Then
        Throw New ArgumentException("This function can only be used for property columns of 'none'-type. Column: " & column.AggregationType.ToString)
      End If

      _row.Cells.Add(column.Key, value.Reference)
    End Sub

    ''' <summary>
    ''' Has a side effect: when the cell is empty, a new empty ReferenceValueList is stored in it
    ''' before being returned, and this happens without a column type check. The returned object is
    ''' the list held by the cell, which AddReferencedRow and RemoveReferencedRow change in place.
    ''' </summary>
    Protected Function GetReferenceValueList(key As String) As ReferenceValueList
      ValidateRow()
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status <> CellStatus.Value) Then
        cell = _row.Cells.Add(column.Key, New ReferenceValueList)
      End If
      Return DirectCast(cell.Value, ReferenceValueList)
    End Function

    ''' <summary>
    ''' References that cannot be resolved are skipped. For example, three stored references of
    ''' which one no longer resolves give a list of two rows, in stored order.
    ''' </summary>
    Protected Function GetReferencedRowList(key As String) As List(Of Row)
      ValidateRow()
      Dim returnList As New List(Of Row)
      Dim refRow As Row = Nothing
      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)
      Dim cell As Cell = _row.Cells(column.Key)
      If (cell.Status = CellStatus.Value) Then
        Dim values As ReferenceValueList = DirectCast(cell.Value, ReferenceValueList)
        For Each item As ReferenceValue In values
          If (Model.Helper.TryGetTableRow(item, refRow)) Then
            returnList.Add(refRow)
          End If
        Next
      End If
      Return returnList
    End Function

    ''' <summary>
    ''' Only Nothing clears the cell. An empty list stores an empty ReferenceValueList, which is
    ''' unlike the value-list setters above.
    ''' </summary>
    Protected Sub SetReferencedRowList(key As String, value As List(Of Row))
      ValidateRow()
      If (value Is Nothing) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim refList As ReferenceValueList = New ReferenceValueList
      For Each row As Row In value
        refList.Add(row.Reference)
      Next
      SetReferenceValueList(key, refList)
    End Sub

    ''' <summary>
    ''' Nothing clears the cell. Otherwise the given list object itself is stored, after checking
    ''' that the column holds a list of references.
    ''' </summary>
    Protected Sub SetReferenceValueList(key As String, value As ReferenceValueList)
      ValidateRow()
      If (value Is Nothing) Then
        ClearPropertyValue(key)
        Return
      End If

      Dim identity As IdentityBase = GetIdentity(identityName:=key)
      Dim column As ColumnBase = GetPropertyColumn(identity)

      'Only reference properties can be handled by this function.
      If (column.ColumnType <> DataModel.Columns.ColumnType.Reference) Then
        Throw New ArgumentException("This function can only be used for property columns of reference-type. Column: " & column.ColumnType.ToString)
      End If
      If (column.AggregationType <> AggregationType.List) Then
        Throw New ArgumentException("This function can only be used for property columns of 'list'-type. Column: " & column.AggregationType.ToString)
      End If

      _row.Cells.Add(column.Key, value)
    End Sub

    ''' <summary>
    ''' Uses the row's Reference, so the row must not be Nothing.
    ''' </summary>
    Protected Function RemoveReferencedRow(key As String, row As Row) As Boolean
      Return RemoveReferencedRow(key, row.Reference)
    End Function

    ''' <summary>
    ''' Reading the list through GetReferenceValueList can create an empty list cell even when
    ''' nothing ends up being removed. The list is written back only after a successful removal,
    ''' which also runs the column type checks.
    ''' </summary>
    Protected Function RemoveReferencedRow(key As String, rowRef As ReferenceValue) As Boolean
      ValidateRow()
      Dim referenceList As ReferenceValueList = GetReferenceValueList(key)
      If (Not referenceList.Remove(rowRef, True)) Then
        Return False     'Alternatively, we could return True.
      End If
      SetReferenceValueList(key, referenceList)
      Return True
    End Function

    Protected Sub AddReferencedRow(key As String, row As Row)
      AddReferencedRow(key, row.Reference)
    End Sub

    ''' <summary>
    ''' Appends to the cell's live list, then writes it back through SetReferenceValueList. That
    ''' write-back is where a column that is not a reference list gets rejected.
    ''' </summary>
    Protected Sub AddReferencedRow(key As String, rowRef As ReferenceValue)     'Note that we do not check for values being added twice.
      ValidateRow()
      Dim referenceList As ReferenceValueList = GetReferenceValueList(key)
      referenceList.Add(rowRef)
      SetReferenceValueList(key, referenceList)
    End Sub

    ''' <summary>
    ''' Throws ArgumentException for a key missing from the cube's identities, so callers never
    ''' receive Nothing from here.
    ''' </summary>
    Private Function GetIdentity(identityKey As IdentityKey) As IdentityBase
      Dim identity As IdentityBase = Nothing
      If (Not Cube.Identities.TryGetValue(identityKey, identity)) Then
        Throw New ArgumentException(String.Format("Unknown identity key {0}.", identityKey))
      End If
      Return identity
    End Function

    ''' <summary>
    ''' The lookup by name goes through Cube, which validates the row first, so a released wrapper
    ''' raises ObjectDisposedException here before any name lookup.
    ''' </summary>
    Private Function GetIdentity(identityName As String) As IdentityBase
      Dim identity As IdentityBase = Nothing
      If (Not Cube.Identities.TryGetValue(identityName, identity)) Then
        Throw New ArgumentException(String.Format("Unknown identity key {0}.", identityName))
      End If
      Return identity
    End Function

    ''' <summary>
    ''' The column is found by the identity's key in the row's own table. A table without that
    ''' column raises ArgumentException naming the table and the identity.
    ''' </summary>
    Private Function GetPropertyColumn(identity As IdentityBase) As ColumnBase
      Dim column As ColumnBase = _row.Table.Columns(identity.Key)
      If (column Is Nothing) Then
        Throw New ArgumentException(String.Format("Column {0}.{1} is not available.", _row.Table.Name, identity.Name))
      End If
      Return column
    End Function

    ''' <summary>
    ''' Called at the start of nearly every member, so any use after Release, Delete or external
    ''' disposal of the row fails immediately.
    ''' </summary>
    Private Sub ValidateRow()
      If (IsReleased) Then
        Throw New ObjectDisposedException(Me.GetType.FullName)
      End If
    End Sub

    Public ReadOnly Property IsReleased As Boolean
      Get
        ' Also true when the row was disposed elsewhere while this wrapper still holds it.
        Return (_row Is Nothing OrElse _row.IsDisposed)
      End Get
    End Property

    ''' <summary>
    ''' Drops the wrapper's hold on the row without disposing it, so the row stays in its table.
    ''' </summary>
    Public Overridable Sub Release()
      _row = Nothing
    End Sub

    ''' <summary>
    ''' Unlike Release, this disposes the row itself. Calling it on a wrapper that is already
    ''' released does nothing.
    ''' </summary>
    Public Sub Delete()
      If (IsReleased) Then
        Return
      End If
      _row.Dispose()
      _row = Nothing
    End Sub

    ''' <summary>
    ''' Equality is by row identity, not by wrapper type. Two wrappers of different derived types
    ''' around the same row are equal, and two released wrappers both hold Nothing, so they also
    ''' compare equal.
    ''' </summary>
    Public Overloads Function Equals(other As ModelRowWrapperBase) As Boolean Implements IEquatable(Of ModelRowWrapperBase).Equals
      Return (other IsNot Nothing AndAlso other.Row Is Me.Row)
    End Function

  End Class
End Namespace
