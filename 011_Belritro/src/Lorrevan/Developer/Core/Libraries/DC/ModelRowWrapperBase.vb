' Wraps one data-cube Row and gives derived classes typed helpers to read and write that row's
' cells by identity key. Each accessor resolves a string or IdentityKey to an identity through the
' cube's Identities, maps that identity to a column of the row's table, and then reads or writes
' the cell stored under that column's key, checking CellStatus.Valid before casting the stored
' value. Setters check the column's ColumnType and AggregationType (Single for scalars, List for
' lists) and throw ArgumentException on a mismatch, while null or empty input usually clears the
' cell through ClearPropertyValue. The wrapped row is the only state, and once it is released or
' disposed most members throw ObjectDisposedException through VerifyNotDisposed.
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification


Namespace Belritro.Lorrevan.Developer.Core.Libraries.DC

''' <summary>
''' Derived classes build named properties on these protected helpers. Equality is defined by the
''' wrapped row, so two wrappers over the same row compare equal.
''' </summary>
Public MustInherit Class ModelRowWrapperBase
    Implements IEquatable(Of ModelRowWrapperBase)


#Region "Constructors"

    ''' <summary>
    ''' Nothing here means the wrapper is released, and IsReleased and every guarded member check
    ''' it.
    ''' </summary>
    Private _row As Row

    ''' <summary>
    ''' Leaves _row as Nothing, so the instance reports IsReleased until a derived constructor calls
    ''' SetTable. Any guarded accessor called before that throws ObjectDisposedException.
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' A valid key binds the wrapper to the existing row with that key. An invalid key appends a
    ''' fresh row instead of failing, so this constructor always ends up bound to a row.
    ''' </summary>
    Public Sub New(table As Table, rowKey As RowKey)

        If rowKey.IsValid Then
            _row = table.Rows(rowKey)
        Else
            _row = table.Rows.Add
        End If
    End Sub

    ''' <summary>
    ''' Delegates the choice between reusing the table's sole row and appending a new one to
    ''' SetTable.
    ''' </summary>
    Public Sub New(table As Table, singleton As Boolean)
        SetTable(table, singleton)
    End Sub

    Public Sub New(row As Row)
        _row = row
    End Sub

    ''' <summary>
    ''' Resolves the reference through the model's helper and binds to the row it finds. An
    ''' unresolvable reference throws ArgumentException rather than leaving a released wrapper
    ''' behind.
    ''' </summary>
    Public Sub New(rowReference As ReferenceValue, model As Model)
        If Not model.Helper.TryGetTableRow(rowReference, _row) Then
            Throw New ArgumentException("Invalid row reference", NameOf(rowReference))
        End If
    End Sub

    ''' <summary>
    ''' Reuses the existing row only when singleton is True and the table holds exactly one row.
    ''' With zero rows, two or more rows, or singleton False, a new row is appended. For example, a
    ''' singleton table with one row is reused, but one that already holds two rows gets a third.
    ''' </summary>
    Protected Sub SetTable(table As Table, singleton As Boolean)
        If singleton AndAlso table.Rows.Count = 1 Then
            _row = table.Rows.First
        Else
            _row = table.Rows.Add
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Not guarded by VerifyNotDisposed, so after Release or Delete it returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property Row As Row
        Get
            Return _row
        End Get
    End Property


    ''' <summary>
    ''' Table, Model and Cube all navigate from the wrapped row and throw ObjectDisposedException
    ''' once it is released. The identity and column lookups below depend on them.
    ''' </summary>
    Public ReadOnly Property Table As Table
        Get
            VerifyNotDisposed()
            Return Row.Table
        End Get
    End Property

    Public ReadOnly Property Model As Model
        Get
            VerifyNotDisposed()
            Return Row.Model
        End Get
    End Property

    Public ReadOnly Property Cube As Cube
        Get
            VerifyNotDisposed()
            Return Row.Model.Cube
        End Get
    End Property


#Region "Property Access"

    ''' <summary>
    ''' The string and IdentityKey overloads throw ArgumentException for a key unknown to the cube
    ''' before any cell is touched, then defer to the IdentityBase overload.
    ''' </summary>
    Protected Function ClearPropertyValue(identityKey As String) As Boolean
        VerifyNotDisposed()
        Dim identity = GetIdentityByIdentityKey(identityKey)
        Return ClearPropertyValue(identity)
    End Function

    Protected Function ClearPropertyValue(key As IdentityKey) As Boolean
        VerifyNotDisposed()
        Dim identity = GetIdentityByIdentityKey(key)
        Return ClearPropertyValue(identity)
    End Function

    ''' <summary>
    ''' Returns False for a null identity. Otherwise the result is whatever Row.Cells.Remove reports
    ''' for the column's key.
    ''' </summary>
    Protected Function ClearPropertyValue(identity As IdentityBase) As Boolean
        VerifyNotDisposed()
        If identity Is Nothing Then Return False

        Dim column = GetColumn(identity)
        If column Is Nothing Then Return False

        Return Row.Cells.Remove(column.Key)
    End Function

#End Region

#Region "DataType Wrapper"

#Region "Boolean"
    ''' <summary>
    ''' Returns Nothing when the cell is not Valid, so callers can tell an unset value from False.
    ''' The cast expects the column to hold BooleanValue cells.
    ''' </summary>
    Protected Function GetBooleanValue(key As String) As Boolean?
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return Nothing

        ' Get value
        Return CType(cell.Value, BooleanValue).Value
    End Function

    ''' <summary>
    ''' The default is returned only when the nullable getter finds no Valid cell.
    ''' </summary>
    Protected Function GetBooleanValue(key As String, [default] As Boolean) As Boolean
        VerifyNotDisposed()
        Dim value = GetBooleanValue(key)
        If value.HasValue Then
            Return value.Value
        End If
        Return [default]
    End Function

    ''' <summary>
    ''' Returns True only when the row's cell was actually written or cleared. Trace with a Valid
    ''' cell holding True: passing True writes nothing and returns False, passing False writes it
    ''' and returns True. Passing Nothing clears the cell and returns True, or returns False if the
    ''' cell was already not Valid.
    ''' </summary>
    Protected Function SetBooleanValueIfChanged(key As String, value As Boolean?) As Boolean
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' check status
        If column.ColumnType <> ColumnType.[Boolean] Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If
        If Not value.HasValue Then
            Dim cell = Row.Cells(column.Key)
            If cell.Status = CellStatus.Valid Then
                ClearPropertyValue(key)
                Return True
            End If
            Return False
        Else
            Dim cell = Row.Cells(column.Key)

            If cell.Status = CellStatus.Valid Then
                If CType(cell.Value, BooleanValue).Value = value Then
                    Return False
                End If
                ' The same Cells.Add call is used whether or not the cell already held a value.
                Row.Cells.Add(column.Key, value.Value)
                Return True
            End If

            ' A cell that is not Valid is written unconditionally, so the first assignment always
            ' reports True.
            Row.Cells.Add(column.Key, value.Value)
            Return True
        End If
    End Function
#End Region

#Region "Double"

    ''' <summary>
    ''' Follows the Boolean pattern: a cell that is not Valid reads as Nothing, and a Valid cell is
    ''' cast to DoubleValue.
    ''' </summary>
    Protected Function GetDoubleValue(key As String) As Double?
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return Nothing

        ' Get value
        Return CType(cell.Value, DoubleValue).Value
    End Function

    Protected Function GetDoubleValue(key As String, [default] As Double) As Double
        VerifyNotDisposed()
        Dim value = GetDoubleValue(key)
        If value.HasValue Then
            Return value.Value
        End If
        Return [default]
    End Function

    ''' <summary>
    ''' Type, aggregation and change rules match SetBooleanValueIfChanged, using ColumnType.Double.
    ''' </summary>
    Protected Function SetDoubleValueIfChanged(key As String, value As Double?) As Boolean
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' check status
        If column.ColumnType <> ColumnType.Double Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If
        If Not value.HasValue Then
            Dim cell = Row.Cells(column.Key)
            If cell.Status = CellStatus.Valid Then
                ClearPropertyValue(key)
                Return True
            End If
            Return False
        Else
            Dim cell = Row.Cells(column.Key)

            If cell.Status = CellStatus.Valid Then
                ' Equality here is exact. A stored 0.30000000000000004 and a new 0.3 differ, so
                ' the value is rewritten and True is returned.
                If CType(cell.Value, DoubleValue).Value = value Then
                    Return False
                End If
                Row.Cells.Add(column.Key, value.Value)
                Return True
            End If

            Row.Cells.Add(column.Key, value.Value)
            Return True
        End If
    End Function

#End Region

#Region "DoubleList"

    ''' <summary>
    ''' Returns a new List copied from the cell's items, so edits to the result do not reach the row
    ''' until they are passed to SetDoubleValueList. A cell that is not Valid yields an empty list.
    ''' </summary>
    Protected Function GetDoubleValueList(key As String) As List(Of Double)
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return New List(Of Double)()


        ' Get value
        Dim list = CType(cell.Value, DoubleValueList)
        Return New List(Of Double)(list.Items)

    End Function

    Protected Sub SetDoubleValueList(key As String, items As List(Of Double))
        VerifyNotDisposed()

        ' Null or empty input clears the cell instead of storing an empty DoubleValueList, so a
        ' later read returns an empty list in both cases. This path skips the type checks below,
        ' although an unknown key still throws from the identity lookup.
        If items Is Nothing OrElse items.Count = 0 Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.Double Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.List Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        ' Add items to cell
        Dim newValue = New DoubleValueList(items.Count)
        For Each item In items
            newValue.AddItem(item)
        Next
        Row.Cells.Add(column.Key, newValue)
    End Sub

#End Region

#Region "Measure"

    ''' <summary>
    ''' Returns the stored MeasureValue, or Nothing when the cell is not Valid.
    ''' </summary>
    Protected Function GetMeasureValue(key As String) As MeasureValue
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return Nothing

        ' Get value
        Return CType(cell.Value, MeasureValue)
    End Function

    ''' <summary>
    ''' A measure with no Valid cell reads as 0.0.
    ''' </summary>
    Protected Function GetMeasureValueAsDouble(key As String) As Double
        Return GetMeasureValueAsDouble(key, 0.0)
    End Function

    Protected Function GetMeasureValueAsDouble(key As String, [default] As Double) As Double
        ' The disposal check happens inside GetMeasureValue.
        Dim value = GetMeasureValue(key)
        If value Is Nothing Then
            Return [default]
        End If

        Return value.Value
    End Function

    ''' <summary>
    ''' Unlike GetMeasureValue, an unknown key or a table without the column returns False instead
    ''' of throwing. When False is returned, value is left as the caller passed it.
    ''' </summary>
    Public Function TryGetMeasureValueAsDouble(key As String, ByRef value As Double) As Boolean
        Dim identity As IdentityBase = Nothing
        Dim column As ColumnBase = Nothing
        VerifyNotDisposed()

        ' Get target column
        If Not TryGetIdentity(key, identity) OrElse Not TryGetColumn(identity, column) Then
            Return False
        End If

        Dim cell = Row.Cells(column.Key)
        If cell.Status = CellStatus.Valid Then
            value = CType(cell.Value, MeasureValue).Value
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Wraps the raw double in a new MeasureValue, so the change test below uses MeasureValue's =
    ''' operator rather than a Double comparison.
    ''' </summary>
    Protected Function SetMeasureValueIfChanged(key As String, value As Double) As Boolean
        Return SetMeasureValueIfChanged(key, New MeasureValue(value))
    End Function

    Protected Function SetMeasureValueIfChanged(key As String, value As MeasureValue) As Boolean
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' check status
        If column.ColumnType <> ColumnType.MeasureValue Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If
        ' A null MeasureValue is the clear request and follows the same True/False rules as a null
        ' Boolean.
        If value Is Nothing Then
            Dim cell = Row.Cells(column.Key)
            If cell.Status = CellStatus.Valid Then
                ClearPropertyValue(key)
                Return True
            End If
            Return False
        Else
            Dim cell = Row.Cells(column.Key)

            If cell.Status = CellStatus.Valid Then
                If CType(cell.Value, MeasureValue) = value Then
                    Return False
                End If
                Row.Cells.Add(column.Key, value)
                Return True
            End If

            Row.Cells.Add(column.Key, value)
            Return True
        End If
    End Function

#End Region

#Region "Measure List"

    ''' <summary>
    ''' A cell that is not Valid yields a new MeasureValueList that is not stored in the row. A
    ''' Valid cell's value is returned as the cast cell value, unlike the other list getters, which
    ''' build a new List.
    ''' </summary>
    Protected Function GetMeasureValueList(key As String) As MeasureValueList
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return New MeasureValueList()

        ' Cast value
        Dim list = CType(cell.Value, MeasureValueList)
        Return list

    End Function

    ''' <summary>
    ''' Projects each item's Value into a fresh List(Of Double) and does not touch the stored list.
    ''' </summary>
    Protected Function GetMeasureValueListAsDouble(key As String) As List(Of Double)
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return New List(Of Double)

        ' Cast value
        Dim list = CType(cell.Value, MeasureValueList)

        Dim result = New List(Of Double)

        For Each item In list.Items
            result.Add(item.Value)
        Next
        Return result

    End Function


    ''' <summary>
    ''' Takes plain doubles and hands each one to MeasureValueList.AddItem. As with the other list
    ''' setters, null or empty input clears the cell.
    ''' </summary>
    Protected Sub SetMeasureValueList(key As String, items As List(Of Double))
        VerifyNotDisposed()

        If items Is Nothing OrElse items.Count = 0 Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.MeasureValue Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.List Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        ' Add items to cell
        Dim newValue = New MeasureValueList(items.Count)
        For Each item In items
            newValue.AddItem(item)
        Next
        Row.Cells.Add(column.Key, newValue)
    End Sub

#End Region


#Region "Integer"

    ''' <summary>
    ''' All four Integer getters funnel into the four-argument form. The overloads without a default
    ''' return Nothing for an unset cell.
    ''' </summary>
    Protected Function GetIntegerValue(key As String) As Integer?
        Return GetIntegerValue(key, Row, Nothing)
    End Function

    Protected Function GetIntegerValue(key As String, [default] As Integer?) As Integer?
        Return GetIntegerValue(key, Row, [default])
    End Function

    Protected Function GetIntegerValue(key As String, row As Row) As Integer?
        Return GetIntegerValue(key, row, Nothing)
    End Function

    ''' <summary>
    ''' The column is found in this wrapper's own table, and its key then indexes the supplied row's
    ''' cells. The supplied row is therefore read with this table's column keys.
    ''' </summary>
    Protected Function GetIntegerValue(key As String, row As Row, [default] As Integer?) As Integer?
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = row.Cells(column.Key)
        ' A cell that is not Valid returns the caller's default, which may itself be Nothing.
        If cell.Status <> CellStatus.Valid Then Return [default]

        ' Get value
        Return CType(cell.Value, IntegerValue).Value

    End Function

    ''' <summary>
    ''' Uses the same tolerant lookup as TryGetMeasureValueAsDouble: a missing identity, column or
    ''' Valid cell returns False without throwing. Here it is Protected, whereas the measure and
    ''' string variants are Public.
    ''' </summary>
    Protected Function TryGetIntegerValue(key As String, ByRef value As Integer) As Boolean
        Dim identity As IdentityBase = Nothing
        Dim column As ColumnBase = Nothing
        VerifyNotDisposed()

        ' Get target column
        If Not TryGetIdentity(key, identity) OrElse Not TryGetColumn(identity, column) Then
            Return False
        End If

        Dim cell = Row.Cells(column.Key)
        If cell.Status = CellStatus.Valid Then
            value = CType(cell.Value, IntegerValue).Value
            Return True
        End If

        Return False
    End Function

    Protected Function SetIntegerValueIfChanged(key As String, value As Integer?) As Boolean
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' check status
        If column.ColumnType <> ColumnType.Integer Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If
        If Not value.HasValue Then
            Dim cell = Row.Cells(column.Key)
            If cell.Status = CellStatus.Valid Then
                ClearPropertyValue(key)
                Return True
            End If
            Return False
        Else
            Dim cell = Row.Cells(column.Key)

            If cell.Status = CellStatus.Valid Then
                ' Value is known to be present on this branch, so the comparison is plain Integer
                ' equality.
                If CType(cell.Value, IntegerValue).Value = value Then
                    Return False
                End If
                Row.Cells.Add(column.Key, value.Value)
                Return True
            End If

            Row.Cells.Add(column.Key, value.Value)
            Return True
        End If
    End Function

#End Region

#Region "Integer List"

    ''' <summary>
    ''' Returns a copy, so changes must be written back through SetIntegerValueList.
    ''' </summary>
    Protected Function GetIntegerValueList(key As String) As List(Of Integer)
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return New List(Of Integer)

        ' Get value
        Dim list = CType(cell.Value, IntegerValueList)
        Return New List(Of Integer)(list.Items)

    End Function

    ''' <summary>
    ''' Null or empty input clears the cell. Otherwise the column must be an Integer List column.
    ''' </summary>
    Protected Sub SetIntegerValueList(key As String, items As List(Of Integer))
        VerifyNotDisposed()

        If items Is Nothing OrElse items.Count = 0 Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.Integer Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.List Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        ' Add items to cell
        Dim newValue = New IntegerValueList(items.Count)
        For Each item In items
            newValue.AddItem(item)
        Next
        Row.Cells.Add(column.Key, newValue)
    End Sub

#End Region

#Region "String"

    Protected Function GetStringValue(key As String) As String
        ' Passes a typed Nothing as the default, so an unset cell reads as Nothing.
        Return GetStringValue(key, CType(Nothing, String))
    End Function

    Protected Function GetStringValue(key As String, [default] As String) As String
        ' The argument order swaps here: the Public overload takes the row first and the key
        ' second.
        Dim value = GetStringValue(Row, key)
        If value Is Nothing Then
            Return [default]
        End If
        Return value
    End Function

    ''' <summary>
    ''' Public, and it reads the supplied row using this wrapper's table columns, as GetIntegerValue
    ''' with a row argument does.
    ''' </summary>
    Public Function GetStringValue(row As Row, key As String) As String
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return Nothing

        ' Get value
        Return CType(cell.Value, StringValue).Value
    End Function

    ''' <summary>
    ''' A missing key, missing column or cell that is not Valid returns False, leaving value
    ''' unchanged.
    ''' </summary>
    Public Function TryGetStringValue(key As String, ByRef value As String) As Boolean
        Dim identity As IdentityBase = Nothing
        Dim column As ColumnBase = Nothing
        VerifyNotDisposed()

        ' Get target column
        If Not TryGetIdentity(key, identity) OrElse Not TryGetColumn(identity, column) Then
            Return False
        End If

        Dim cell = Row.Cells(column.Key)
        If cell.Status = CellStatus.Valid Then
            value = CType(cell.Value, StringValue).Value
            Return True
        End If

        Return False
    End Function

    Protected Function SetStringValueIfChanged(key As String, value As String) As Boolean
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' check status
        If column.ColumnType <> ColumnType.String Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If
        ' Null and empty string both count as no value. Passing "" clears a Valid cell and returns
        ' True, or returns False when nothing was stored, so an empty string is never written.
        If String.IsNullOrEmpty(value) Then
            Dim cell = Row.Cells(column.Key)
            If cell.Status = CellStatus.Valid Then
                ClearPropertyValue(key)
                Return True
            End If
            Return False
        Else
            Dim cell = Row.Cells(column.Key)

            If cell.Status = CellStatus.Valid Then
                If CType(cell.Value, StringValue).Value = value Then
                    Return False
                End If
                Row.Cells.Add(column.Key, value)
                Return True
            End If

            Row.Cells.Add(column.Key, value)
            Return True
        End If
    End Function

#End Region

#Region "String List"

    ''' <summary>
    ''' Returns a copied list, or an empty list when the cell is not Valid.
    ''' </summary>
    Protected Function GetStringValueList(key As String) As List(Of String)
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return New List(Of String)

        ' Get value
        Dim list = CType(cell.Value, StringValueList)
        Return New List(Of String)(list.Items)

    End Function

    ''' <summary>
    ''' Null or empty input clears the cell. Otherwise each string is copied into a new
    ''' StringValueList that replaces the cell.
    ''' </summary>
    Protected Sub SetStringValueList(key As String, value As List(Of String))
        VerifyNotDisposed()

        If value Is Nothing OrElse value.Count = 0 Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.String Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.List Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        ' Add items to cell
        Dim newValue = New StringValueList(value.Count)
        For Each item In value
            newValue.AddItem(item)
        Next
        Row.Cells.Add(column.Key, newValue)
    End Sub

#End Region


#Region "Reference"

    ''' <summary>
    ''' Returns Nothing both when the cell is unset and when the stored reference no longer resolves
    ''' to a row in the model.
    ''' </summary>
    Protected Function GetReferencedRow(key As String) As Row
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then Return Nothing

        ' Get value
        Dim reference = CType(cell.Value, ReferenceValue)
        Dim targetRow As Row = Nothing
        If Not Model.Helper.TryGetTableRow(reference, targetRow) Then Return Nothing

        Return targetRow
    End Function

    ''' <summary>
    ''' Stores a reference to the other wrapper's row. A released wrapper exposes a Nothing row, so
    ''' passing it clears the cell.
    ''' </summary>
    Protected Sub SetReferencedRow(key As String, value As ModelRowWrapperBase)
        SetReferencedRow(key, value.Row)
    End Sub

    Protected Sub SetReferencedRow(key As String, value As Row)
        VerifyNotDisposed()

        If value Is Nothing Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.Reference Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.Single Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        ' Stores the row's Reference rather than the row itself, so GetReferencedRow must resolve
        ' it back through Model.Helper.
        Row.Cells.Add(column.Key, value.Reference)
    End Sub

#End Region

#Region "Reference List"

    ''' <summary>
    ''' Unlike the other list getters, a cell that is not Valid is replaced by a new empty
    ''' ReferenceValueList stored in the row, so this read can create a cell. The returned list is
    ''' the stored value that AddReferencedRow and RemoveReferencedRow then edit.
    ''' </summary>
    Protected Function GetReferenceValueList(key As String) As ReferenceValueList
        VerifyNotDisposed()

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status <> CellStatus.Valid Then
            cell = Row.Cells.Add(column.Key, New ReferenceValueList())
        End If

        Return CType(cell.Value, ReferenceValueList)
    End Function

    ''' <summary>
    ''' References that fail to resolve are skipped, so the result can be shorter than the stored
    ''' list. For example, three stored references with one unresolvable give two rows, in stored
    ''' order.
    ''' </summary>
    Protected Function GetReferencedRowList(key As String) As List(Of Row)
        VerifyNotDisposed()

        Dim resultList As New List(Of Row)

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Get value cast
        Dim cell = Row.Cells(column.Key)
        If cell.Status = CellStatus.Valid Then
            ' Get value
            Dim referenceList = CType(cell.Value, ReferenceValueList)
            For Each item As ReferenceValue In referenceList
                Dim targetRow As Row = Nothing
                If Model.Helper.TryGetTableRow(item, targetRow) Then resultList.Add(targetRow)
            Next
        End If

        Return resultList
    End Function

    ''' <summary>
    ''' Only Nothing clears. A non-null empty list stores an empty ReferenceValueList, unlike the
    ''' scalar list setters, which clear on empty input.
    ''' </summary>
    Protected Sub SetReferencedRowList(key As String, value As List(Of Row))
        VerifyNotDisposed()

        If value Is Nothing Then
            ClearPropertyValue(key)
            Return
        End If


        ' Converts each row to its Reference before the type-checked store in
        ' SetReferenceValueList.
        Dim referenceList = New ReferenceValueList
        For Each referencedRow As Row In value
            referenceList.Add(referencedRow.Reference)
        Next

        SetReferenceValueList(key, referenceList)
    End Sub

    ''' <summary>
    ''' After the Reference and List checks, the given list object is stored as the cell's value.
    ''' </summary>
    Protected Sub SetReferenceValueList(key As String, value As ReferenceValueList)
        VerifyNotDisposed()

        If value Is Nothing Then
            ClearPropertyValue(key)
            Return
        End If

        ' Get target column
        Dim identity = GetIdentityByIdentityKey(key)
        Dim column = GetColumn(identity)

        ' Check column type
        If column.ColumnType <> ColumnType.Reference Then
            Throw New ArgumentException("Unexpected column type: " + column.ColumnType.ToString())
        End If
        If column.AggregationType <> AggregationType.List Then
            Throw New ArgumentException("Unexpected aggregation type: " + column.AggregationType.ToString())
        End If

        Row.Cells.Add(column.Key, value)
    End Sub

    Protected Function RemoveReferencedRow(key As String, row As Row) As Boolean
        Return RemoveReferencedRow(key, row.Reference)
    End Function

    ''' <summary>
    ''' Fetches the stored list, creating it if needed, removes rowRef, and writes the list back.
    ''' When Remove reports False, nothing is written back and False is returned, although
    ''' GetReferenceValueList may already have stored an empty list.
    ''' </summary>
    Protected Function RemoveReferencedRow(key As String, rowRef As ReferenceValue) As Boolean
        VerifyNotDisposed()

        Dim referenceList = GetReferenceValueList(key)
        If Not referenceList.Remove(rowRef, True) Then
            Return False
        End If
        SetReferenceValueList(key, referenceList)
        Return True
    End Function

    Protected Sub AddReferencedRow(key As String, row As Row)
        AddReferencedRow(key, row.Reference)
    End Sub

    ''' <summary>
    ''' Appends rowRef to the list from GetReferenceValueList and stores it again through
    ''' SetReferenceValueList, which re-checks the column's type and aggregation.
    ''' </summary>
    Protected Sub AddReferencedRow(key As String, rowRef As ReferenceValue)
        VerifyNotDisposed()

        Dim referenceList = GetReferenceValueList(key)
        referenceList.Add(rowRef)
        SetReferenceValueList(key, referenceList)
    End Sub

#End Region

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Throws ArgumentException naming the key instead of returning Nothing, so callers use the
    ''' result without a null check. Both overloads go through Cube, so they also throw
    ''' ObjectDisposedException after release.
    ''' </summary>
    Private Function GetIdentityByIdentityKey(key As IdentityKey) As IdentityBase
        Dim identityBase As IdentityBase = Nothing
        If Not Cube.Identities.TryGetValue(key, identityBase) Then Throw New ArgumentException($"Cannot find identity key ""{key}"" in cube")
        Return identityBase
    End Function

    Private Function GetIdentityByIdentityKey(key As String) As IdentityBase
        Dim identityBase As IdentityBase = Nothing
        If Not Cube.Identities.TryGetValue(key, identityBase) Then Throw New ArgumentException($"Cannot find identity key ""{key}"" in cube")
        Return identityBase
    End Function

    ''' <summary>
    ''' Non-throwing form used by the Try getters: an unknown key simply returns False.
    ''' </summary>
    Private Function TryGetIdentity(key As String, ByRef value As IdentityBase) As Boolean
        Return Cube.Identities.TryGetValue(key, value)
    End Function

    ''' <summary>
    ''' Looks the column up by the identity's key. A missing column throws, and the message carries
    ''' the table name and the identity name.
    ''' </summary>
    Private Function GetColumn(identity As IdentityBase) As ColumnBase
        Dim column = Table.Columns(identity.Key)
        If column Is Nothing Then Throw New ArgumentException($"Table column ""{Table.Name}"" with name ""{identity.Name}"" not found.")
        Return column
    End Function

    ''' <summary>
    ''' Delegates to Table.TryGetColumn, so a missing column returns False rather than throwing.
    ''' </summary>
    Private Function TryGetColumn(identity As IdentityBase, ByRef value As ColumnBase) As Boolean
        Return Table.TryGetColumn(identity, value)
    End Function

    ''' <summary>
    ''' Called at the start of most members, which makes every later step rely on a live row.
    ''' </summary>
    Private Sub VerifyNotDisposed()
        If Me.IsReleased Then
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End If
    End Sub

#End Region

#Region "Dispose Support"

    ''' <summary>
    ''' True for a wrapper that was never bound, after Release, after Delete, and when the row was
    ''' disposed elsewhere.
    ''' </summary>
    Public ReadOnly Property IsReleased As Boolean
        Get
            Return _row Is Nothing OrElse _row.IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Drops only the reference, leaving the row in its table. Overridable so derived classes can
    ''' release their own state as well.
    ''' </summary>
    Public Overridable Sub Release()
        _row = Nothing
    End Sub


    ''' <summary>
    ''' Disposes the row and then drops the reference. Calling it on an already released wrapper
    ''' does nothing.
    ''' </summary>
    Public Sub Delete()
        If Not IsReleased Then
            _row.Dispose()
            _row = Nothing
        End If
    End Sub

#End Region

#Region "IEquatable Implementation"
    ''' <summary>
    ''' Compares the wrapped rows with Row's = operator, so two wrappers are equal exactly when that
    ''' operator says their rows are.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As ModelRowWrapperBase) As Boolean Implements IEquatable(Of ModelRowWrapperBase).Equals
        Return other.Row = Me.Row
    End Function
#End Region

End Class

End Namespace
