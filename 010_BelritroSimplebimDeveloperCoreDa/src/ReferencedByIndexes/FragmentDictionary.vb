Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace Global.ReferencedByIndexes

    ''' <summary>
    ''' 辞書のエクステンションです。
    ''' </summary>
    Friend Class FragmentDictionary
        Inherits Dictionary(Of Integer, Global.ReferencedByIndexes.ReferencedByIndexBase)

#Region "メソッド"

        ''' <summary>
        ''' インスタンスを初期化します。
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' キーをもとに子を取得します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <returns></returns>
        Friend Function GetChild(ByVal Key As Integer) As Global.ReferencedByIndexes.ReferencedByIndexBase

            ' A missing key gets a new empty record, so every lookup leaves an entry behind.
            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then

                Item_s = New EmptyReferenceList(Key)

                Me.Add(Key, Item_s)

            End If

            Return Item_s

        End Function

        ''' <summary>
        ''' キーをもとに要素を削除します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        Friend Sub RemoveChild(ByVal Key As Integer)

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Me.TryGetValue(Key, Item_s) Then

                ' The record is closed before its key is dropped, so it is never left unclosed
                ' after removal.
                Item_s.Close()

                Me.Remove(Key)

            End If

        End Sub

        ''' <summary>
        ''' キーをもとに範囲インデックスを挿入します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <param name="tableKey">The referencing table's key</param>
        ''' <param name="columnKey">The referencing column's key</param>
        ''' <param name="rowKey">The referencing row's key</param>
        Friend Sub InsertRange(ByVal Key As Integer, ByVal tableKey As Integer, ByVal columnKey As Integer, ByVal rowKey As Integer)

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then
                ' GetChild adds an empty record for a missing key, so the first branch below then
                ' turns it into a single range.
                Item_s = Me.GetChild(Key)
            End If

            If TypeOf Item_s Is EmptyReferenceList Then

                Dim Single_s As New ReferencedByIndexes.SingleValueReferenceList(Key, tableKey, columnKey, rowKey)

                Me(Key) = Single_s

            ElseIf TypeOf Item_s Is ReferencedByIndexes.SingleValueReferenceList Then

                Dim Single_s As ReferencedByIndexes.SingleValueReferenceList = DirectCast(Item_s, ReferencedByIndexes.SingleValueReferenceList)

                ' When its column (ColumnValue) equals columnKey, the record becomes a block that takes only the
                ' row; otherwise it becomes a range list.
                If Single_s.ColumnValue = columnKey Then

                    ' Blockにする
                    Dim Block_s As New ReferencedByIndexes.ColumnBlockReferenceList(Single_s)

                    Block_s.AddRow(rowKey)

                    Me(Key) = Block_s

                Else

                    Dim Range_s As New ReferencedByIndexes.ReferenceRowList(Single_s)

                    Range_s.Add(tableKey, columnKey, rowKey)

                    Me(Key) = Range_s

                End If

            ElseIf TypeOf Item_s Is ReferencedByIndexes.ColumnBlockReferenceList Then

                Dim Block_s As ReferencedByIndexes.ColumnBlockReferenceList = DirectCast(Item_s, ReferencedByIndexes.ColumnBlockReferenceList)

                ' A matching columnKey only adds a row to the block. Any other columnKey turns it into a range
                ' list.
                If Block_s.GetColumnKeyValue() = columnKey Then

                    Block_s.AddRow(rowKey)

                Else

                    Dim Range_s As New ReferencedByIndexes.ReferenceRowList(Block_s)

                    Range_s.Add(tableKey, columnKey, rowKey)

                    Me(Key) = Range_s

                End If

            Else

                ' Any record not in one of the other three forms is taken as a range list, so a
                ' fourth form would throw InvalidCastException here.
                Dim Range_s As ReferencedByIndexes.ReferenceRowList = DirectCast(Item_s, ReferencedByIndexes.ReferenceRowList)

                Range_s.Add(tableKey, columnKey, rowKey)

            End If

        End Sub

        ''' <summary>
        ''' キーをもとに範囲インデックスを削除します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <param name="tableKey">The referencing table's key</param>
        ''' <param name="columnKey">The referencing column's key</param>
        ''' <param name="rowKey">The referencing row's key</param>
        ''' <returns>正否</returns>
        Friend Function RemoveRange(ByVal Key As Integer, ByVal tableKey As Integer, ByVal columnKey As Integer, ByVal rowKey As Integer) As Boolean

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then
                Return False
            End If

            If TypeOf Item_s Is EmptyReferenceList Then

                Return False

            ElseIf TypeOf Item_s Is ReferencedByIndexes.SingleValueReferenceList Then

                Dim Single_s As ReferencedByIndexes.SingleValueReferenceList = DirectCast(Item_s, ReferencedByIndexes.SingleValueReferenceList)

                ' A single range is matched on its row only; tableKey and columnKey are not consulted.
                If Single_s.RowValue <> rowKey Then
                    Return False
                End If

                Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New EmptyReferenceList(Single_s)

                Me(Empty_s.Index) = Empty_s

                Return True

            ElseIf TypeOf Item_s Is ReferencedByIndexes.ColumnBlockReferenceList Then

                Dim Block_s As ReferencedByIndexes.ColumnBlockReferenceList = DirectCast(Item_s, ReferencedByIndexes.ColumnBlockReferenceList)

                If Not Block_s.RemoveRow(columnKey, rowKey) Then
                    Return False
                End If

                ' An emptied record reverts to the empty form, and its key stays in the
                ' dictionary.
                If Block_s.Count = 0 Then

                    Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New EmptyReferenceList(Block_s)

                    Me(Empty_s.Index) = Empty_s

                    Return True

                End If

            ElseIf TypeOf Item_s Is ReferencedByIndexes.ReferenceRowList Then

                Dim Range_s As ReferencedByIndexes.ReferenceRowList = DirectCast(Item_s, ReferencedByIndexes.ReferenceRowList)

                If Not Range_s.Remove(columnKey, rowKey) Then
                    Return False
                End If

                If Range_s.Count = 0 Then

                    Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New EmptyReferenceList(Range_s)

                    Me(Empty_s.Index) = Empty_s

                    Return True

                End If

            End If

            ' This is also reached after a successful removal that leaves entries, so False alone
            ' does not mean nothing was removed.
            Return False

        End Function

        ''' <summary>
        ''' すべてのフラグメントを圧縮します。
        ''' </summary>
        Friend Sub DeflateAll()

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase

            For Each Item_s In Me.Values

                ' Each record compresses itself. No record changes form here.
                Item_s.Deflate()

            Next

        End Sub

#End Region

        ''' <summary>
        ''' フラグメント数を取得します。
        ''' </summary>
        Friend ReadOnly Property FragmentCount As Integer
            Get

                Dim CC As Integer = 0
                Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase

                For Each Item_s In Me.Values

                    ' This is a sum over all forms. For example, counts 3, 0 and 2 give 5. An
                    ' Integer overflow throws OverflowException.
                    CC = CC + Item_s.Count

                Next

                Return CC

            End Get
        End Property

    End Class

End Namespace

' Written for the build: the two record forms of FragmentDictionary defined nowhere, from its calls (the empty
' form in FragmentDictionary's namespace: its own, k, would hide the loop variables named k elsewhere). A record
' lists who references one row (its Index): the empty form, and the block form (rows of one referencing
' table and column); the single form is ReferencedByIndexes.SingleValueReferenceList, the general form
' ReferencedByIndexes.ReferenceRowList.
Namespace Global.ReferencedByIndexes

    Friend NotInheritable Class EmptyReferenceList
        Inherits Global.ReferencedByIndexes.ReferencedByIndexBase

        Friend Sub New(ByVal key As Integer)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' The empty form a record falls back to when its last reference is removed.
        ''' </summary>
        Friend Sub New(ByVal record As Global.ReferencedByIndexes.ReferencedByIndexBase)
            MyBase.New(record.Index)
        End Sub

        Friend Overrides ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Overrides Function Contains(first As Integer, second As Integer, third As Integer) As Boolean
            Return False
        End Function

        Friend Overrides Sub Close()
        End Sub

        Friend Overrides Sub Deflate()
        End Sub

        Friend Overrides ReadOnly Property AllReferencedByRows As ReferenceValueList
            Get
                Return New ReferenceValueList()
            End Get
        End Property

        Default Friend Overrides ReadOnly Property ReferencedByRows(first As Integer) As ReferenceValueList
            Get
                Return New ReferenceValueList()
            End Get
        End Property

        Default Friend Overrides ReadOnly Property ReferencedByRows(first As Integer, second As Integer) As ReferenceValueList
            Get
                Return New ReferenceValueList()
            End Get
        End Property

        Default Friend Overrides ReadOnly Property ReferencedByRows(classification As ClassificationBase, identity As IdentityBase, model As Model) As ReferenceValueList
            Get
                Return New ReferenceValueList()
            End Get
        End Property

        Friend Overrides ReadOnly Property ReferencedByCells(model As Model) As List(Of Cell)
            Get
                Return New List(Of Cell)()
            End Get
        End Property

    End Class

End Namespace

Namespace Global.ReferencedByIndexes

    Friend NotInheritable Class ColumnBlockReferenceList
        Inherits Global.ReferencedByIndexes.ReferencedByIndexBase

        Private ReadOnly mTable As Integer
        Private ReadOnly mColumn As Integer
        Private mRows As List(Of Integer)

        ''' <summary>
        ''' The block a single reference grows into when a second row of the same column references the row.
        ''' </summary>
        Friend Sub New(ByVal singleReference As Global.ReferencedByIndexes.SingleValueReferenceList)
            MyBase.New(singleReference.Index)
            mTable = singleReference.ReferencingTableKey
            mColumn = singleReference.ColumnValue
            mRows = New List(Of Integer)
            mRows.Add(singleReference.RowValue)
        End Sub

        Friend ReadOnly Property TableKeyValue As Integer
            Get
                Return mTable
            End Get
        End Property

        ''' <summary>
        ''' The referencing column of every row in the block.
        ''' </summary>
        Friend Function GetColumnKeyValue() As Integer
            Return mColumn
        End Function

        Friend ReadOnly Property Rows As IEnumerable(Of Integer)
            Get
                Return mRows
            End Get
        End Property

        ''' <summary>
        ''' Adds a referencing row (of the block's column); a row already held is not added twice.
        ''' </summary>
        Friend Sub AddRow(ByVal row As Integer)
            If Not mRows.Contains(row) Then mRows.Add(row)
        End Sub

        ''' <summary>
        ''' Removes the referencing row when it is of the block's column.
        ''' </summary>
        Friend Function RemoveRow(ByVal column As Integer, ByVal row As Integer) As Boolean
            Return column = mColumn AndAlso mRows.Remove(row)
        End Function

        Friend Overrides ReadOnly Property Count As Integer
            Get
                Return mRows.Count
            End Get
        End Property

        Friend Overrides Function Contains(table As Integer, column As Integer, row As Integer) As Boolean
            Return table = mTable AndAlso column = mColumn AndAlso mRows.Contains(row)
        End Function

        Friend Overrides Sub Close()
            mRows = Nothing
        End Sub

        Friend Overrides Sub Deflate()
            mRows.TrimExcess()
        End Sub

        Friend Overrides ReadOnly Property AllReferencedByRows As ReferenceValueList
            Get
                Dim result As New ReferenceValueList(mRows.Count)
                For Each row As Integer In mRows
                    result.AddInternal(mTable, row)
                Next
                Return result
            End Get
        End Property

        Default Friend Overrides ReadOnly Property ReferencedByRows(table As Integer) As ReferenceValueList
            Get
                If table = mTable Then Return Me.AllReferencedByRows
                Return New ReferenceValueList()
            End Get
        End Property

        Default Friend Overrides ReadOnly Property ReferencedByRows(table As Integer, column As Integer) As ReferenceValueList
            Get
                If table = mTable AndAlso column = mColumn Then Return Me.AllReferencedByRows
                Return New ReferenceValueList()
            End Get
        End Property

        ''' <summary>
        ''' The rows when the referencing table has the classification and its column the identity.
        ''' </summary>
        Default Friend Overrides ReadOnly Property ReferencedByRows(classification As ClassificationBase, identity As IdentityBase, model As Model) As ReferenceValueList
            Get
                Dim table As Table = model.Tables(mTable)
                If table IsNot Nothing AndAlso table.Classifications.Contains(classification.Key) Then
                    Dim column As ColumnBase = table.Columns.ItemByKeyValue(mColumn)
                    If column IsNot Nothing AndAlso column.Identities.Contains(identity) Then Return Me.AllReferencedByRows
                End If
                Return New ReferenceValueList()
            End Get
        End Property

        ''' <summary>
        ''' The referencing cells that hold a value.
        ''' </summary>
        Friend Overrides ReadOnly Property ReferencedByCells(model As Model) As List(Of Cell)
            Get
                Dim result As New List(Of Cell)
                Dim table As Table = Nothing
                Dim row As Row = Nothing
                If model.Tables.TryGetTable(mTable, table) Then
                    For Each rowKeyValue As Integer In mRows
                        If table.TryGetRow(rowKeyValue, row) Then
                            Dim cell As Cell = row.Cells(mColumn)
                            If cell.Status = CellStatus.Available Then result.Add(cell)
                        End If
                    Next
                End If
                Return result
            End Get
        End Property

    End Class

End Namespace
