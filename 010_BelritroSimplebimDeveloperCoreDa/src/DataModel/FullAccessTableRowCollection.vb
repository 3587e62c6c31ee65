' Keeps a full-access table's rows in a store keyed by each row's integer key value, and serves
' lookups, counts, enumeration and snapshots from that store. Every AddInternal overload runs the
' same steps: check disposal, build a FullAccessRow for the parent table, put it in the store,
' then register it in the parent table's referenced-by index. The store can be swapped for a
' freshly sized one while empty, and is dropped to Nothing on disposal. TableRowDictionary wraps a
' Dictionary and refuses rows whose table key value differs from the one it was created with.
Imports Infragistics.Win.UltraWinCalcManager.ButtonDropDown
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math

Namespace DataModel
    Partial Public NotInheritable Class FullAccessTableRowCollection
        Inherits TableRowCollection

#Region "TableRowDictionary"

        ''' <summary>
        ''' Replaced by ResetIfEmpty and set to Nothing by SetDisposed and DisposeAll, so members
        ''' that use it afterwards would meet Nothing.
        ''' </summary>
        Private _dictRow As TableRowDictionary

#End Region

#Region "Constructors"

        Friend Sub New(ByVal table As Table)

            MyBase.New(table)
            ' Starts with capacity 0, so the store grows as rows are added.
            _dictRow = New TableRowDictionary(table.KeyValue, 0)

        End Sub

        Friend Sub New(ByVal table As Table, ByVal capacity As Integer)

            MyBase.New(table, capacity)
            _dictRow = New TableRowDictionary(table.KeyValue, capacity)

        End Sub

#End Region

#Region "Override inherited members"

        ''' <summary>
        ''' Swaps in a new store of the given capacity only while no rows are held and returns True;
        ''' with 0 rows and capacity 500 it presizes for 500, with 3 rows it returns False and keeps
        ''' the store.
        ''' </summary>
        Friend Function ResetIfEmpty(ByVal capacity As Integer) As Boolean

            If _dictRow.Count <= 0 Then
                _dictRow = New TableRowDictionary(Me.ParentTable.KeyValue, capacity)
                Return True
            End If

            Return False

        End Function

        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator

            Return GetEnumerator()

        End Function

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)

            Return _dictRow.GetEnumerator()

        End Function

        ''' <summary>
        ''' A key that is not held gives Nothing instead of an exception, e.g. key 7 in a table
        ''' without row 7.
        ''' </summary>
        Default Friend Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row

            Get

                Dim _tmp As Row = Nothing

                If _dictRow.TryGetValue(rowKeyValue, _tmp) Then Return _tmp

                Return Nothing

            End Get

        End Property

        ''' <summary>
        ''' Looks the row up by the integer value of the key, through the indexer above.
        ''' </summary>
        Default Public Overrides ReadOnly Property Item(ByVal key As RowKey) As Row

            Get

                Return Me(key.Value)

            End Get

        End Property

        ''' <summary>
        ''' LINQ First over the dictionary's values, so an empty collection throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Overrides Function First() As Row

            Return _dictRow.First()

        End Function

        Public Overrides ReadOnly Property Contains(ByVal key As RowKey) As Boolean

            Get

                Return _dictRow.ContainsKey(key.Value)

            End Get

        End Property

        Friend Function TryGetRow(ByVal keyValue As Integer, ByRef row As Row) As Boolean

            Return _dictRow.TryGetValue(keyValue, row)

        End Function

        ''' <summary>
        ''' Each read copies the current rows into a new list, so later adds or removals do not show
        ''' in a snapshot already taken.
        ''' </summary>
        Public Overrides ReadOnly Property AsReadOnly() As ReadOnlyCollection(Of Row)

            Get

                Return _dictRow.AsReadOnly()

            End Get

        End Property

        Public Overrides ReadOnly Property Count() As Integer

            Get

                Return _dictRow.Count

            End Get

        End Property

        Protected Overrides Function AddInternal() As Row

            Return AddInternal(-1)

        End Function

        Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row

            CheckDisposed()
            Dim _row = New FullAccessRow(Me.ParentTable, keyValue)
            ' Add throws on a duplicate key or on a row of another table, and then the row is not
            ' registered below.
            _dictRow.Add(_row)
            ' Registration comes after the store accepts the row, so the index only receives rows
            ' that the collection holds.
            Me.ParentTable.RegisterRowToReferencedByIndex(_row)
            Return _row

        End Function

        Protected Overrides Function AddInternal(ByRef actorKey As Actor3DKey) As Row

            Dim _row As Row
            CheckDisposed()
            _row = New FullAccessRow(Me.ParentTable, actorKey)
            _dictRow.Add(_row)
            Me.ParentTable.RegisterRowToReferencedByIndex(_row)
            Return _row

        End Function

        Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row

            Dim _row As Row
            CheckDisposed()
            _row = New FullAccessRow(Me.ParentTable, sourceRow)
            _dictRow.Add(_row)
            Me.ParentTable.RegisterRowToReferencedByIndex(_row)
            Return _row

        End Function

        ''' <summary>
        ''' Unlike the AddInternal overloads, it does not call RegisterRowToReferencedByIndex, and
        ''' the cast throws InvalidCastException when ParentTable is not a FullAccessTable.
        ''' </summary>
        Friend Sub AddOrMoveRow(ByVal sourceRow As Row)

            CheckDisposed()
            Dim _hisRow As New FullAccessRow( _
                CType(Me.ParentTable, FullAccessTable), sourceRow)
            _dictRow.Add(_hisRow)

        End Sub

        Friend Overrides Function RemoveInternal(ByVal key As RowKey) As Boolean

            Return True

        End Function

        Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)

            ' A key that is not held is ignored, since Dictionary.Remove then just returns False.
            _dictRow.Remove(item.KeyValue)

        End Sub

        Public Overrides Sub Clear()

            ' Rows are copied to a list before disposal so the store is not enumerated while
            ' Dispose runs; the list is only created when at least one row exists.
            Dim _arlRowsToBeDeleted As List(Of Row) = Nothing
            For Each _row In _dictRow
                If _arlRowsToBeDeleted Is Nothing Then
                    _arlRowsToBeDeleted = New List(Of Row)
                End If
                _arlRowsToBeDeleted.Add(_row)
            Next

            If _arlRowsToBeDeleted IsNot Nothing Then
                For Each _row In _arlRowsToBeDeleted
                    _row.Dispose()
                Next
            End If

            ' Emptied only after every row has been disposed.
            _dictRow.Clear()
        End Sub

        ''' <summary>
        ''' Trims the spare capacity of every row's cell store (FullAccessTable.Optimize).
        ''' </summary>
        Friend Sub Optimize()
            For Each _row As Row In Me
                ' The cast throws InvalidCastException for any row whose cells are not a
                ' FullAccessRowCellCollection.
                CType(_row.Cells, FullAccessRowCellCollection).Compact()
            Next
        End Sub

        Friend Overrides Sub SetDisposed()

            'If not already set disposed
            If IsDisposed = False Then

                ' Clear runs before the store is dropped because it enumerates and clears the
                ' store, and the IsDisposed check keeps a second call from reaching a store that
                ' is already Nothing.
                Me.Clear()
                _dictRow = Nothing
                MyBase.SetDisposed()

            End If

        End Sub

        Friend Overrides Sub DisposeAll()

            ' The base class handles disposal first; the rows are not passed through Clear here.
            MyBase.DisposeAll()
            _dictRow = Nothing

        End Sub

#End Region


    End Class

    ' Written for the build: TableRowDictionary, the store of a full-access table's rows keyed by row
    ' key value, with the members FullAccessTableRowCollection calls.
    Friend NotInheritable Class TableRowDictionary
        Implements IEnumerable(Of Row)

        ''' <summary>
        ''' Compared in Add with each row's TableKeyValue to turn away rows of other tables.
        ''' </summary>
        Private ReadOnly _tableKeyValue As Integer
        Private ReadOnly _rows As Dictionary(Of Integer, Row)

        Friend Sub New(ByVal tableKeyValue As Integer, ByVal capacity As Integer)
            _tableKeyValue = tableKeyValue
            ' A negative capacity makes the Dictionary constructor throw
            ' ArgumentOutOfRangeException.
            _rows = New Dictionary(Of Integer, Row)(capacity)
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Friend Function ContainsKey(ByVal rowKeyValue As Integer) As Boolean
            Return _rows.ContainsKey(rowKeyValue)
        End Function

        Friend Function TryGetValue(ByVal rowKeyValue As Integer, ByRef row As Row) As Boolean
            Return _rows.TryGetValue(rowKeyValue, row)
        End Function

        ''' <summary>
        ''' A row of another table, or a second row under a key already held, is refused.
        ''' </summary>
        Friend Sub Add(ByVal row As Row)
            If row.TableKeyValue <> _tableKeyValue Then
                Throw New ArgumentException("The row belongs to another table.", "row")
            End If
            ' Dictionary.Add throws ArgumentException when the key value is already present.
            _rows.Add(row.KeyValue, row)
        End Sub

        Friend Function Remove(ByVal rowKeyValue As Integer) As Boolean
            Return _rows.Remove(rowKeyValue)
        End Function

        Friend Sub Clear()
            _rows.Clear()
        End Sub

        Friend Function First() As Row
            Return _rows.Values.First()
        End Function

        Friend Function AsReadOnly() As System.Collections.ObjectModel.ReadOnlyCollection(Of Row)
            Return New List(Of Row)(_rows.Values).AsReadOnly()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            ' Enumerates the dictionary's values, so the order is not tied to key value or
            ' insertion.
            Return _rows.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' The non-generic interface hands out the same enumerator as the generic one.
        ''' </summary>
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
