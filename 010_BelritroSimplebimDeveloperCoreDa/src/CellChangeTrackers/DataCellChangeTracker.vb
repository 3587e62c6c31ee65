' Records which cells changed, grouped by the key of the model that owns them, and later turns
' those cell keys back into rows. Callers add or remove cells, either letting the model come from
' the cell's own table or passing a model key explicitly. Queries resolve the stored keys against
' a model's current tables and skip keys whose column or row no longer resolves. A client value
' passed at construction is kept alongside and handed back unchanged by ClientValue.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Global.CellChangeTrackers
    ''' <summary>
    ''' Holds one key set per model; a model gets an entry on its first added cell and loses it on
    ''' ClearModel or when its set's Count falls to 0.
    ''' </summary>
    Friend Class DataCellChangeTracker
        ''' <summary>
        ''' Stored as Object but only assigned from a CellValueBase, which is what lets ClientValue
        ''' cast it back with DirectCast.
        ''' </summary>
        Private _clientValue As Object
        Private _cellKeysByModel As Dictionary(Of ModelKey, Global.Cache.CellKeySet)


        Friend Sub New(ByRef ccb As CellValueBase)
            _cellKeysByModel = New Dictionary(Of ModelKey, Global.Cache.CellKeySet)
            _clientValue = ccb
        End Sub

        ''' <summary>
        ''' The key goes into the set for the given model, which need not be the model of the cell's
        ''' own table; the set's own Add decides what a repeated key does.
        ''' </summary>
        Friend Sub AddCellForModel(ByRef c As Cell, modelKey As ModelKey)
            Dim cell As Global.Cache.CellKeySet
            If Not _cellKeysByModel.ContainsKey(modelKey) Then
                cell = New Global.Cache.CellKeySet()
                _cellKeysByModel.Add(modelKey, cell)
            Else
                cell = _cellKeysByModel(modelKey)
            End If
            cell.Add(c.Key)
        End Sub

        Friend Sub AddCell(ByRef c As Cell)
            Call AddCellForModel(c, c.Table.Model.Key)
        End Sub

        ''' <summary>
        ''' A model with no entry is ignored, so removing a cell that was never added does nothing.
        ''' </summary>
        Friend Sub RemoveCellForModel(c As Cell, modelKey As ModelKey)
            If _cellKeysByModel.ContainsKey(modelKey) Then
                Dim cell As Global.Cache.CellKeySet = _cellKeysByModel(modelKey)
                cell.Remove(c.Key)
                ' Dropping the emptied set keeps IsEmpty and ModelKeys limited to models that
                ' still hold keys.
                If cell.Count = 0 Then
                    _cellKeysByModel.Remove(modelKey)
                End If
            End If
        End Sub

        Friend Sub RemoveCell(c As Cell)
            Call RemoveCellForModel(c, c.Table.Model.Key)
        End Sub

        Friend ReadOnly Property ModelKeys() As ReadOnlyCollection(Of ModelKey)
            Get
                ' Copying into a fresh list makes the result a snapshot, so later adds or removals
                ' do not alter a collection already handed out.
                Dim temp As List(Of ModelKey) = New List(Of ModelKey)()

                For Each kvp As KeyValuePair(Of ModelKey, Global.Cache.CellKeySet) In _cellKeysByModel
                    temp.Add(kvp.Key)
                Next
                Return New ReadOnlyCollection(Of ModelKey)(temp)
            End Get
        End Property

        Friend ReadOnly Property ClientValue() As CellValueBase
            Get
                Return DirectCast(_clientValue, CellValueBase)
            End Get
        End Property

        Friend ReadOnly Property IsEmpty() As Boolean
            Get
                Return _cellKeysByModel.Count = 0
            End Get
        End Property

        Friend Sub ClearModel(m As Model)
            Dim mk As ModelKey = m.Key
            ' Clearing a model that has no entry is a no-op.
            If _cellKeysByModel.ContainsKey(mk) Then
                Call _cellKeysByModel(mk).Clear()
                Call _cellKeysByModel.Remove(mk)
            End If
        End Sub

        Friend Function GetChangedRows(m As Model) As RowCollection
            Dim ck As CellKey
            Dim cell As Global.Cache.CellKeySet
            Dim mk As ModelKey = m.Key
            Dim temp As RowCollection
            Dim row As Row

            ' A model with no entry yields a new empty collection rather than Nothing, so callers
            ' can iterate the result directly.
            If _cellKeysByModel.ContainsKey(mk) Then
                cell = _cellKeysByModel(mk)
                temp = New RowCollection()
                row = Nothing
                For Each ck In cell
                    ' Rows are found through the model's helper from the whole cell key. The Not
                    ' temp(row.Key) test skips a row already collected, so a row with three
                    ' changed cells appears once.
                    If m.Helper.TryGetTableRow(ck, row) AndAlso Not temp(row.Key) Then
                        temp.Add(row)
                    End If
                Next
                Return temp
            Else
                Return New RowCollection()
            End If
        End Function

        '目的のモデルに含まれる指定の属性のアイテムに対応するRowを列挙
        Friend Function GetChangedRowsByIdentity(m As Model, iden As IdentityBase) As RowCollection
            Dim ck As CellKey
            Dim cell As Global.Cache.CellKeySet
            Dim col As ColumnBase = Nothing
            Dim row As Row = Nothing

            ' With no identity given, the filter is dropped and every changed row of the model is
            ' returned.
            If Not iden Is Nothing Then
                Dim rc As New RowCollection()
                If _cellKeysByModel.ContainsKey(m.Key) Then
                    cell = _cellKeysByModel(m.Key)
                    For Each ck In cell
                        ' A key counts only if its column still exists in the model and carries
                        ' the identity; the row is then looked up in that column's own table.
                        If m.Tables.TryGetColumn(ck.ColumnKey, col) AndAlso col.Identities.Contains(iden) Then
                            If col.Table.TryGetRow(ck.RowKey, row) AndAlso Not rc(row.Key) Then
                                Call rc.Add(row)
                            End If
                        End If
                    Next
                End If
                Return rc
            Else
                Return GetChangedRows(m)
            End If
        End Function

        ''' <summary>
        ''' Answers whether any stored key of the model lies on a column carrying iden, in a table
        ''' listed in ct, with its row still present. The scan returns True on the first such key
        ''' and False when the model has no entry or no key qualifies.
        ''' </summary>
        Friend Function HasChangedIdentity(m As Model, iden As IdentityBase, ct As Belritro.simplebim.Developer.Core.DataCube.Query.TableCollection) As Boolean
            Dim ck As CellKey
            Dim cell As Global.Cache.CellKeySet
            Dim col As ColumnBase = Nothing
            Dim row As Row = Nothing
            Dim mk As ModelKey = m.Key

            If _cellKeysByModel.ContainsKey(mk) Then
                cell = _cellKeysByModel(mk)
                For Each ck In cell
                    If m.Tables.TryGetColumn(ck.ColumnKey, col) AndAlso ct.Contains(col.Table) AndAlso col.Identities.Contains(iden) Then
                        If col.Table.TryGetRow(ck.RowKey, row) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

    End Class
End Namespace
