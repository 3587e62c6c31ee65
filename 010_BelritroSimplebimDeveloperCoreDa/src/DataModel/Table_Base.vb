' Table is the abstract base of every table kind in a model: it owns the identities,
' classifications and columns, and keeps per-row side data in dictionaries keyed by row key value.
' That side data covers 3D and 2D reference geometry, appearances and node overrides, and an
' optional index of rows that other tables reference. Appearance lookups try the table's own
' override first and then fall back to the parent model. The Write methods emit header, columns,
' per-row geometry and cell data in that layout for a matching reader. A conversion constructor
' lets another table kind take over all of this state under the same key.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers

Namespace DataModel

    <DebuggerDisplay("Name = {Name}")>
    Partial Public MustInherit Class Table
        Inherits ModelItemBase
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IIdentificationBase

#Region " Construction "
        ''' <summary>
        ''' Guards tableKeyCtr so that tables created on different threads never receive the same
        ''' allocated key.
        ''' </summary>
        Private Shared syncRoot As Object = New Object()

        ''' <summary>
        ''' Highest table key allocated or loaded so far; being Shared, one counter serves every
        ''' table of every model in the process.
        ''' </summary>
        Private Shared tableKeyCtr As Integer
        ''' <summary>
        ''' Allocates or accepts a table key. With the counter at 5, keyValue -1 returns 6 and
        ''' leaves the counter at 6; keyValue 10 returns 10 and raises the counter to 10, so the
        ''' next allocation gives 11; keyValue 3 returns 3 and leaves the counter alone.
        ''' </summary>
        Private Shared Function GetNewTableKey(ByVal keyValue As Integer) As Integer
            Dim ret As Integer

            SyncLock syncRoot
                If keyValue = -1 Then
                    tableKeyCtr += 1
                    ret = tableKeyCtr
                Else
                    ret = keyValue
                    ' Raising the counter past a loaded key keeps later allocations from reusing
                    ' it.
                    If ret > tableKeyCtr Then tableKeyCtr = ret
                End If
            End SyncLock

            Return ret
        End Function

        ''' <summary>
        ''' A new, empty table of the model whose source identity is the given identity. A keyValue
        ''' of -1 allocates a new key (ModelTableCollection passes -1, the loaders the saved key).
        ''' </summary>
        Friend Sub New(ByVal identity As IdentityBase, ByVal parent As Model, ByVal keyValue As Integer, ByVal initialColumnCapacity As Integer)
            MyBase.New(parent)
            ' The key is assigned before any collection is created, so the collections built with
            ' Me below already see the table's final KeyValue.
            Me._key = GetNewTableKey(keyValue)
            ' Every per-row dictionary starts empty; the referenced-by index is not created here
            ' and AllowReferencedBy starts False.
            Me.m_RowReferenceGeometries = New Dictionary(Of Integer, RowReferenceGeometry)
            Me.m_RegisteredIdentityKeys = New Dictionary(Of Integer, Integer)
            Me._registeredReferencedBy = New Dictionary(Of Integer, HashSet(Of Integer))
            Me._duplicateIdentitiesPerModel = New Dictionary(Of Integer, Integer)
            Me._referenceGeometry3D = New Dictionary(Of Integer, RowReferenceGeometry3D)
            Me._referenceGeometry2D = New Dictionary(Of Integer, RowReferenceGeometry2D)
            Me._appearance3Ds = New Dictionary(Of Integer, Appearance3D)
            Me._appearance3DNodeOverrides = New Dictionary(Of Integer, Appearance3DNodeOverride)
            Me._appearance2Ds = New Dictionary(Of Integer, Appearance2D)
            Me._appearance2DNodeOverrides = New Dictionary(Of Integer, Appearance2DNodeOverride)
            ' The classification and column collections receive Me as their owner; the conversion
            ' constructor later re-points them with SetTable and SetParent.
            Me._classifications = New TableClassificationCollection(Me)
            ' -1 (the Add overloads' "no capacity given") reserves nothing.
            Me._columns = If(initialColumnCapacity < 0, New TableColumnCollection(Me), New TableColumnCollection(Me, initialColumnCapacity))
            Me._identities = New TableIdentityCollection(Me)
            ' The identity passed in is the first and only entry, which Name, Description and
            ' SourceIdentity read through the collection's SourceIdentity.
            Me._identities.Add(identity)
        End Sub

        ''' <summary>
        ''' The same table as another table type (ModelTableCollection.ConvertTo...): it takes over the
        ''' source's key, identities, classifications, columns and per-row data; the source then only
        ''' drops its references (DisposeCopy).
        ''' </summary>
        Friend Sub New(ByVal source As Table)
            ' Assigning the fields hands over the same dictionary and collection instances, so
            ' changes made through either object are visible through the other.
            MyBase.New(source.Model)
            ' Taking over the key makes the converted table compare equal to its source and give
            ' the same hash code.
            Me._key = source._key
            ' Fields not assigned here, such as the delete-queue and disposed flags, start at
            ' their defaults on the new object.
            Me._allowReferencedBy = source._allowReferencedBy
            Me._referencedBy = source._referencedBy
            Me.m_RowReferenceGeometries = source.m_RowReferenceGeometries
            Me.m_RegisteredIdentityKeys = source.m_RegisteredIdentityKeys
            Me._registeredReferencedBy = source._registeredReferencedBy
            Me._duplicateIdentitiesPerModel = source._duplicateIdentitiesPerModel
            Me._referenceGeometry3D = source._referenceGeometry3D
            Me._referenceGeometry2D = source._referenceGeometry2D
            Me._appearance3Ds = source._appearance3Ds
            Me._appearance3DNodeOverrides = source._appearance3DNodeOverrides
            Me._appearance2Ds = source._appearance2Ds
            Me._appearance2DNodeOverrides = source._appearance2DNodeOverrides
            Me._appearance3DOverride = source._appearance3DOverride
            Me._appearance2DOverride = source._appearance2DOverride
            Me._classifications = source._classifications
            ' The shared collections are told that this object is now their owner, so lookups
            ' through them reach the new table rather than the source.
            Me._classifications.SetTable(Me)
            Me._columns = source._columns
            Me._columns.SetParent(Me)
            Me._identities = source._identities
            Me._identities.SetParent(Me)
        End Sub

#End Region

#Region " Key "
        Private _key As Integer
        ''' <summary>
        ''' Set once by a constructor and never changed afterwards; used as the table part of every
        ''' ReferenceValue built for this table's rows.
        ''' </summary>
        Public ReadOnly Property KeyValue As Integer Implements IIdentificationBase.KeyValue
            Get
                Return Me._key
            End Get
        End Property
#End Region

#Region " Misc. "
        ''' <summary>
        ''' Written into the table header by WriteTableHeader, so the setting survives a save and
        ''' load.
        ''' </summary>
        Private _allowReferencedBy As Boolean

        ''' <summary>
        ''' When this is True, the index from CreateReferencedBy exists (setting the flag creates it),
        ''' because the methods that check this flag then dereference it.
        ''' </summary>
        Public Property AllowReferencedBy As Boolean
            Get
                Return Me._allowReferencedBy
            End Get
            Set(value As Boolean)
                ' Clearing the flag leaves the existing index in place, so turning it back on
                ' reuses that index instead of starting with an empty one.
                Me._allowReferencedBy = value
                ' Turning the flag on creates the index the flag-checking members use.
                If value AndAlso Me._referencedBy Is Nothing Then Me.CreateReferencedBy()
            End Set
        End Property

        Private _helper As TableHelper

        Private _isInDeleteQueue As Boolean
        ''' <summary>
        ''' Marks the table first and then every row currently in Rows; no member here clears the
        ''' flag again.
        ''' </summary>
        Public Sub PutIntoDeleteQueue()
            Me._isInDeleteQueue = True

            For Each rw In Me.Rows
                rw.PutIntoDeleteQueue()
            Next
        End Sub
        Public ReadOnly Property IsInDeleteQueue As Boolean
            Get
                Return Me._isInDeleteQueue
            End Get
        End Property
#End Region

#Region " Identities "
        Private _identities As TableIdentityCollection
        Public ReadOnly Property Identities As TableIdentityCollection
            Get
                ' CheckDisposed runs before the field is read, because DisposeReleaseTable sets
                ' _identities to Nothing.
                Me.CheckDisposed()
                Return Me._identities
            End Get
        End Property
#End Region

#Region " Classifications "
        Private _classifications As TableClassificationCollection
        Public ReadOnly Property Classifications As TableClassificationCollection
            Get
                Me.CheckDisposed()
                Return Me._classifications
            End Get
        End Property
#End Region

#Region " Columns "
        Private _columns As TableColumnCollection
        Public ReadOnly Property Columns As TableColumnCollection
            Get
                Me.CheckDisposed()
                Return Me._columns
            End Get
        End Property

        ''' <summary>
        ''' Passes the request straight to the column collection and returns its Boolean result
        ''' unchanged.
        ''' </summary>
        Public Function SetInitialColumnCapacity(ByVal capacity As Integer) As Boolean
            Return Me._columns.AdjustCapacity(capacity)
        End Function

        ' By key value: the row cell collections call TryGetColumn with an Integer, which otherwise binds to the String (identity key) form.
        Friend Function TryGetColumn(ByVal key As Integer, ByRef column As ColumnBase) As Boolean
            Return Me._columns.TryGetItem(key, column)
        End Function
        ''' <summary>
        ''' Unwraps the ColumnKey and looks the column up by its integer key value, the same path as
        ''' the Friend Integer overload.
        ''' </summary>
        Public Function TryGetColumn(ByVal key As ColumnKey, ByRef column As ColumnBase) As Boolean
            Return Me._columns.TryGetItem(key.Value, column)
        End Function
        ''' <summary>
        ''' An IdentityKey is handed to the collection as is, so the lookup goes by identity rather
        ''' than by column key value.
        ''' </summary>
        Public Function TryGetColumn(ByVal key As IdentityKey, ByRef column As ColumnBase) As Boolean
            Return Me._columns.TryGetItem(key, column)
        End Function
        ''' <summary>
        ''' Goes through the Columns indexer, which also runs CheckDisposed; when nothing matches,
        ''' column keeps whatever value the caller passed in.
        ''' </summary>
        Public Function TryGetColumn(ByVal key As String, ByRef column As ColumnBase) As Boolean
            Dim cb As ColumnBase = Me.Columns(key)

            If cb IsNot Nothing Then
                column = cb
                Return True
            End If

            Return False

        End Function
        ''' <summary>
        ''' Looks up by the identity's Key through the same indexer; a miss returns False and leaves
        ''' column untouched.
        ''' </summary>
        Public Function TryGetColumn(ByVal columnIdentity As IdentityBase, ByRef column As ColumnBase) As Boolean
            Dim cb As ColumnBase = Me.Columns(columnIdentity.Key)

            If cb IsNot Nothing Then
                column = cb
                Return True
            Else
                Return False
            End If
        End Function
        Friend Overridable Sub UnregisterColumn(item As ColumnBase)

        End Sub


#End Region

#Region " Unique and identical rows "
        ''' <summary>
        ''' Returns all rows bucketed into identity groups, where each group contains identical rows
        ''' </summary>
        ''' <returns></returns>
        Public Function UniqueRows() As RowBucketCollection
            ' The overload without a filter passes Nothing, so both overloads share one grouping
            ' routine.
            Me.CheckDisposed()
            Return Me.UniqueRows(Nothing)
        End Function
        ''' <summary>
        ''' Returns all rows bucketed into identity groups, where each group contains identical rows
        ''' </summary>
        ''' <param name="filter"></param>
        ''' <returns></returns>
        Public Function UniqueRows(ByVal filter As ColumnCollection) As RowBucketCollection
            ' Rows are taken as seeds in Rows order, and each seed not yet placed gets a bucket
            ' holding itself and every row IdenticalRows finds equal to it under the filter.
            Dim coll As RowBucketCollection
            Dim served As HashSet(Of Integer)

            Me.CheckDisposed()

            coll = New RowBucketCollection()
            served = New HashSet(Of Integer)()

            ' For rows A, B and C where only A equals C, seed A yields bucket {A, C}, seed B
            ' yields {B}, and C is skipped because it is already in served.
            For Each seed In Me.Rows
                If Not served.Contains(seed.KeyValue) Then
                    Dim identicalRows As RowCollection
                    Dim bucket As RowBucket

                    identicalRows = Me.IdenticalRows(seed, True, filter)
                    bucket = New RowBucket(Me.Name)

                    For Each rw In identicalRows
                        bucket.Add(rw)
                        ' Recording each placed row key stops that row from starting a bucket of
                        ' its own later.
                        served.Add(rw.KeyValue)
                    Next

                    coll.Add(bucket)
                End If

                ' Once every row has been placed, the remaining seeds would all be skipped, so the
                ' loop stops early.
                If served.Count = Me.Rows.Count Then Exit For
            Next

            Return coll

        End Function
        ''' <summary>
        ''' Returns all rows that are identical to a seed row
        ''' </summary>
        ''' <param name="seed">The seed row</param>
        ''' <param name="includeSeed">Indicates if the seed row shall be included in the result</param>
        ''' <returns></returns>
        Public Function IdenticalRows(ByVal seed As Row, ByVal includeSeed As Boolean) As RowCollection
            Me.CheckDisposed()
            Return Me.IdenticalRows(seed, includeSeed, Nothing)
        End Function
        ''' <summary>
        ''' Returns all rows that are identical to a seed row
        ''' </summary>
        ''' <param name="seed">The seed row</param>
        ''' <param name="includeSeed">Indicates if the seed row shall be included in the result</param>
        ''' <param name="filter"></param>
        ''' <returns></returns>
        Public Function IdenticalRows(ByVal seed As Row, ByVal includeSeed As Boolean, ByVal filter As ColumnCollection) As RowCollection
            ' Scans every row of the table once, so the cost grows with the row count for each
            ' seed.
            Dim coll As RowCollection

            Me.CheckDisposed()

            coll = New RowCollection()

            For Each rw In Me.Rows
                ' The seed is recognised with the Row = operator and is never passed to Equals; it
                ' appears in the result only when includeSeed is True.
                If rw = seed Then
                    If includeSeed Then coll.Add(rw)
                    Continue For
                End If
                ' Every other row is compared with Row.Equals against the seed, restricted by the
                ' filter; the overloads without a filter pass Nothing.
                If rw.Equals(seed, filter) Then coll.Add(rw)
            Next

            Return coll

        End Function
#End Region

#Region " Reference geometry "



#Region " Handle ReferenceBy "

        ''' <summary>
        ''' Returns Nothing while no index has ever been created, which is the state of a table
        ''' whose AllowReferencedBy was never set.
        ''' </summary>
        Friend ReadOnly Property ReferencedBy As Global.ReferencedByIndexes.FragmentDictionary
            Get
                Return Me._referencedBy
            End Get
        End Property

        ''' <summary>
        ''' GetChild is the same call TryGetRowFromReferencedByIndex makes for a key that is not yet
        ''' present; here its result is not kept, and nothing happens while the flag is off.
        ''' </summary>
        Friend Sub RegisterRowToReferencedByIndex(row As Row)
            If Me._allowReferencedBy Then
                Me._referencedBy.GetChild(row.KeyValue)
            End If
        End Sub

        Friend Function ContainsRowFromReferencedByIndex(ByVal rowKeyValue As Integer) As Boolean
            ' AndAlso short-circuits, so a table with the flag off answers False without touching
            ' the index, which may not exist.
            Return (Me._allowReferencedBy AndAlso Me._referencedBy.ContainsKey(rowKeyValue))
        End Function

        ''' <summary>
        ''' With the flag on this returns the existing entry for the row, or whatever GetChild
        ''' returns for a new key; with the flag off it returns Nothing.
        ''' </summary>
        Friend Function TryGetRowFromReferencedByIndex(ByVal rowKeyValue As Integer) As Global.ReferencedByIndexes.ReferencedByIndexBase
            Dim ret As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Me._allowReferencedBy Then
                If Not Me._referencedBy.TryGetValue(rowKeyValue, ret) Then
                    ret = Me._referencedBy.GetChild(rowKeyValue)
                End If
                Return ret
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Unlike its siblings this does not check AllowReferencedBy, so callers must only use it
        ''' while _referencedBy exists.
        ''' </summary>
        Friend Sub RemoveRowFromReferencedByIndex(ByVal rowKeyValue As Integer)
            Me._referencedBy.RemoveChild(rowKeyValue)
        End Sub

        ''' <summary>
        ''' Replaces any existing index with a new, empty one, dropping everything registered in the
        ''' old one.
        ''' </summary>
        Friend Sub CreateReferencedBy()
            Me._referencedBy = New Global.ReferencedByIndexes.FragmentDictionary()
        End Sub

        ''' <summary>
        ''' Holds the reverse reference information (the index) that specifies whether a row is referenced by geometry from another table
        ''' </summary>
        ''' <remarks>This index is needed to speed up the row selection by geometry based on a search from the "other side"</remarks>
        Private _referencedBy As Global.ReferencedByIndexes.FragmentDictionary
#End Region

        ''' <summary>
        ''' Maps the key of a referencing table to the keys of its columns that point at this
        ''' table's rows; GetReferencedByColumns walks it.
        ''' </summary>
        Friend ReadOnly Property RegisteredReferencedBy As Dictionary(Of Integer, HashSet(Of Integer))
            Get
                Return Me._registeredReferencedBy
            End Get
        End Property

        ''' <summary>
        ''' Registration is only accepted while AllowReferencedBy is False, and the set behind each
        ''' table key collects that table's column keys.
        ''' </summary>
        Friend Sub RegisterReferencedBy(ByVal tableKeyValue As Integer, ByVal columnKeyValue As Integer)
            Dim columnKeys As HashSet(Of Integer) = Nothing

            If Me._allowReferencedBy Then
                Throw New InvalidOperationException("RowKeyValue already registered to table.")
            End If

            If Not Me._registeredReferencedBy.TryGetValue(tableKeyValue, columnKeys) Then
                columnKeys = New HashSet(Of Integer)
                Me._registeredReferencedBy.Add(tableKeyValue, columnKeys)
            End If

            ' A HashSet ignores a column key registered twice for the same table, so repeated
            ' registration is harmless.
            columnKeys.Add(columnKeyValue)
        End Sub



        ''' <summary>
        ''' Finds every cell, across all registered referencing tables and columns, whose reference
        ''' value points at value, by scanning each referencing table's rows in full.
        ''' </summary>
        Friend Function GetReferencedByColumns(ByVal value As ReferenceValue) As List(Of Cell)
            Dim ret As List(Of Cell) = New List(Of Cell)

            For Each rbitem In Me._registeredReferencedBy
                Dim t As Table = Me.Model.Tables(rbitem.Key)
                ' Entries whose table is no longer in the model or is disposed are skipped rather
                ' than removed from the registry.
                If t IsNot Nothing AndAlso Not t.IsDisposed Then
                    For Each r In rbitem.Value
                        Dim c As ColumnBase = t.Columns.ItemByKeyValue(r)
                        ' Only live reference columns can hold a ReferenceValue; any other column
                        ' registered under the key is ignored.
                        If c IsNot Nothing AndAlso Not c.IsDisposed AndAlso c.ColumnType = ColumnType.Reference Then
                            For Each rw In t.Rows
                                Dim curCell = rw.Cells(c.Key)
                                If curCell.HasValue Then
                                    ' Single cells are compared directly and list cells item by
                                    ' item; other aggregation types add nothing.
                                    Select Case c.AggregationType
                                        Case AggregationType.Single
                                            Dim v = DirectCast(curCell.Value, ReferenceValue)
                                            If v.Equals(DirectCast(value, CellValueBase)) Then
                                                ret.Add(curCell)
                                            End If
                                        Case AggregationType.List
                                            Dim v = DirectCast(curCell.Value, ReferenceValueList)
                                            For Each curV In v
                                                If curV.Equals(DirectCast(value, CellValueBase)) Then
                                                    ret.Add(curCell)
                                                    ' Exit For adds a list cell only once, even when
                                                    ' several items in the list point at the same row.
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            Return ret
        End Function

#End Region

#Region " Row geometry in tables "

        Public ReadOnly Property HasReferenceGeometryActors As Boolean
            Get
                ' Both sides are checked, so the 3D scan runs first and the 2D check only runs if
                ' no row has 3D geometry.
                Return Me.HasReferenceGeometry3DActors OrElse Me.HasReferenceGeometry2DActors
            End Get
        End Property

        ''' <summary>
        ''' True only when some row has an actor that actually carries geometry; rows whose actors
        ''' have no geometry do not count.
        ''' </summary>
        Public ReadOnly Property HasReferenceGeometry3D As Boolean
            Get
                If Not Me.Model.HasReferenceGeometry3D Then Return False

                For Each rw As Row In Me.Rows
                    If Me.CheckHasReferenceGeometry3DInternal(rw.KeyValue) Then Return True
                Next

                Return False
            End Get

        End Property
        Public ReadOnly Property HasReferenceGeometry3DActors As Boolean
            Get
                ' Unlike HasReferenceGeometry3D, this counts a row as soon as it lists any actor
                ' key, whether or not the actor has geometry.
                If Not Me.Model.HasReferenceGeometry3D Then Return False

                For Each rw As Row In Me.Rows
                    If Me.HasReferenceGeometry3DActorsInternal(rw.KeyValue) Then Return True
                Next

                Return False
            End Get
        End Property

        Public ReadOnly Property HasReferenceGeometry2D As Boolean
            Get
                If Not Me.Model.HasReferenceGeometry2D Then Return False

                ' Goes over the stored 2D entries rather than the rows, so an entry kept for a key
                ' no longer in Rows still counts.
                For Each item In Me._referenceGeometry2D
                    If item.Value.ActorCount > 0 Then Return True
                Next

                Return False
            End Get
        End Property
        Public ReadOnly Property HasReferenceGeometry2DActors As Boolean
            Get
                ' For 2D, having geometry and having actors are the same test, both based on
                ' ActorCount.
                Return Me.HasReferenceGeometry2D
            End Get
        End Property


#Region " 3D "

        Friend Function HasReferenceGeometry3DActorsInternal(ByVal keyValue As Integer) As Boolean
            ' The model-wide flag is checked first, so a model without 3D reference geometry
            ' answers False without any dictionary lookup.
            If Me.Model.HasReferenceGeometry3D Then
                Return Me.CheckHasReferenceGeometry3DActorsInternal(keyValue)
            End If

            Return False
        End Function
        ''' <summary>
        ''' Checks if the row has any actor keys defined
        ''' </summary>
        ''' <param name="keyValue"></param>
        ''' <returns></returns>
        Private Function CheckHasReferenceGeometry3DActorsInternal(ByVal keyValue As Integer) As Boolean
            Dim rowGeom As RowReferenceGeometry3D = Nothing

            If Me._referenceGeometry3D.TryGetValue(keyValue, rowGeom) Then
                ' Only the number of stored actor keys matters here; the actors themselves are not
                ' looked up in the model.
                Return (rowGeom.ActorKeys.Count > 0)
            End If

            Return False
        End Function
        Friend Function HasReferenceGeometry3DInternal(ByVal keyValue As Integer) As Boolean
            If Me.Model.HasReferenceGeometry3D Then
                Return Me.CheckHasReferenceGeometry3DInternal(keyValue)
            End If

            Return False
        End Function
        ''' <summary>
        ''' Checks if the row has any actor with geometry
        ''' </summary>
        ''' <param name="keyValue"></param>
        ''' <returns></returns>
        Friend Function CheckHasReferenceGeometry3DInternal(ByVal keyValue As Integer) As Boolean
            Dim rowGeom As RowReferenceGeometry3D = Nothing

            If Me._referenceGeometry3D.TryGetValue(keyValue, rowGeom) Then
                For Each actorKey In rowGeom.ActorKeys
                    ' An actor key the model no longer resolves gives Nothing and is skipped, so a
                    ' row with only unresolved keys reports False.
                    Dim actor As Actor3D = Me.Model.ReferenceGeometry3D.Actors(actorKey)
                    If actor IsNot Nothing AndAlso actor.HasGeometry Then Return True
                Next
            End If

            Return False
        End Function
        ''' <summary>
        ''' Checks if the row has any actor with a transformation
        ''' </summary>
        ''' <param name="keyValue"></param>
        ''' <returns></returns>
        Friend Function HasReferenceGeometry3DTransformationInternal(ByVal keyValue As Integer) As Boolean
            Dim rowGeom As RowReferenceGeometry3D = Nothing

            ' Returns before the lookup when the model has no 3D reference geometry at all.
            If Not Me.Model.HasReferenceGeometry3D Then Return False

            If Me._referenceGeometry3D.TryGetValue(keyValue, rowGeom) Then
                For Each actorKey In rowGeom.ActorKeys
                    Dim actor As Actor3D = Me.Model.ReferenceGeometry3D.Actors(actorKey)
                    If actor IsNot Nothing AndAlso actor.HasTransformation Then Return True
                Next
            End If

            Return False
        End Function

#End Region

#Region " 2D "

        Friend Function HasReferenceGeometry2DInternal(ByVal keyValue As Integer) As Boolean
            Dim rowGeom As RowReferenceGeometry2D = Nothing

            If Me.Model.HasReferenceGeometry2D Then
                ' Reports only whether a 2D entry exists for the row, so an entry with zero actors
                ' still yields True.
                Return Me._referenceGeometry2D.TryGetValue(keyValue, rowGeom)
            Else
                Return False
            End If
        End Function
        Friend Function HasReferenceGeometry2DActorInternal(ByVal keyValue As Integer) As Boolean
            If Me.Model.HasReferenceGeometry2D Then
                ' Stricter than HasReferenceGeometry2DInternal: the row must also list at least
                ' one 2D actor key.
                Return Me.CheckHasReferenceGeometryInternal2DActors(keyValue)
            Else
                Return False
            End If
        End Function
        Private Function CheckHasReferenceGeometryInternal2DActors(ByVal keyValue As Integer) As Boolean
            Dim rowGeom As RowReferenceGeometry2D = Nothing

            If Me._referenceGeometry2D.TryGetValue(keyValue, rowGeom) Then
                Return rowGeom.ActorKeys.Count > 0
            Else
                Return False
            End If
        End Function

#End Region

#End Region

#Region " Reference geometry 3D PER ROW "

        ''' <summary>
        ''' Keyed by row key value; entries are created by CreateReferenceGeometry3DInternal or
        ''' supplied by loaders through the Register methods.
        ''' </summary>
        Private _referenceGeometry3D As Dictionary(Of Integer, RowReferenceGeometry3D)
        Private _referenceGeometry2D As Dictionary(Of Integer, RowReferenceGeometry2D)

        Friend Sub RegisterRowReferenceGeometry3DInternal(ByVal key As RowKey, ByVal rowGeom As RowReferenceGeometry3D)
            ' The indexer overwrites any earlier entry for the row; the replaced object is not
            ' disposed here.
            Me._referenceGeometry3D(key.Value) = rowGeom
        End Sub

        Friend Sub RegisterRowReferenceGeometry2DInternal(ByVal key As RowKey, ByVal rowGeom As RowReferenceGeometry2D)
            Me._referenceGeometry2D(key.Value) = rowGeom
        End Sub

        ''' <summary>
        ''' Get-or-create: a second call for the same row returns the object created by the first,
        ''' built around a ReferenceValue of this table's key and the row key.
        ''' </summary>
        Friend Function CreateReferenceGeometry3DInternal(ByVal rowKeyValue As Integer) As RowReferenceGeometry3D
            Dim rowGeom3D As RowReferenceGeometry3D = Nothing

            If Not Me._referenceGeometry3D.TryGetValue(rowKeyValue, rowGeom3D) Then
                rowGeom3D = New RowReferenceGeometry3D(New ReferenceValue(Me.KeyValue, rowKeyValue), Me.Model)
                Me._referenceGeometry3D.Add(rowKeyValue, rowGeom3D)
            End If

            Return rowGeom3D
        End Function

        Friend Function CreateReferenceGeometry2DInternal(ByVal rowKeyValue As Integer) As RowReferenceGeometry2D
            Dim rowGeom2D As RowReferenceGeometry2D = Nothing

            If Not Me._referenceGeometry2D.TryGetValue(rowKeyValue, rowGeom2D) Then
                ' A new entry pairs this table's key with the row key, so the geometry object can
                ' name its row without holding the Row itself.
                rowGeom2D = New RowReferenceGeometry2D(New ReferenceValue(Me.KeyValue, rowKeyValue), Me.Model)
                Me._referenceGeometry2D.Add(rowKeyValue, rowGeom2D)
            End If

            Return rowGeom2D

        End Function

        Friend Function TryGetRowReferenceGeometry3DInternal(ByVal rowKeyValue As Integer, ByRef rowGeom3D As RowReferenceGeometry3D) As Boolean
            Return Me._referenceGeometry3D.TryGetValue(rowKeyValue, rowGeom3D)
        End Function

        Friend Function TryGetRowReferenceGeometry2DInternal(ByVal rowKeyValue As Integer, ByRef rowGeom2D As RowReferenceGeometry2D) As Boolean
            Return Me._referenceGeometry2D.TryGetValue(rowKeyValue, rowGeom2D)
        End Function

        Friend Sub RemoveRowReferenceGeometry3DInternal(ByVal rowKeyValue As Integer)
            Dim rowGeom3D As RowReferenceGeometry3D = Nothing

            ' The geometry object is disposed before its entry is removed; a row without an entry
            ' is a no-op.
            If Me._referenceGeometry3D.TryGetValue(rowKeyValue, rowGeom3D) Then
                rowGeom3D.Dispose()
                Me._referenceGeometry3D.Remove(rowKeyValue)
            End If
        End Sub

        Friend Sub RemoveRowReferenceGeometry2DInternal(ByVal rowKeyValue As Integer)
            Dim rowGeom2D As RowReferenceGeometry2D = Nothing

            If Me._referenceGeometry2D.TryGetValue(rowKeyValue, rowGeom2D) Then
                ' The 2D object is released through _Dispose rather than Dispose, then its entry
                ' is dropped.
                rowGeom2D._Dispose()
                Me._referenceGeometry2D.Remove(rowKeyValue)
            End If

        End Sub

#End Region

#Region "Reference geometry 3D PER ROW - Appearance "
        ' Holds the information defining appearances
        Friend Sub RegisterRowAppearance3D(ByVal rowKeyValue As Integer, ByVal appearance As Appearance3D)
            ' Replaces any appearance already stored for the row without reporting it.
            Me._appearance3Ds(rowKeyValue) = appearance
        End Sub
        ''' <summary>
        ''' Checks if a row has a 3D appearance defined.
        ''' </summary>
        ''' <param name="rowKeyValue">The key of the row to check</param>
        ''' <returns>True if the row has a reference geometry 3D appearance.</returns>
        Friend Function HasAppearance3DInternal(ByVal rowKeyValue As Integer) As Boolean
            Return Me._appearance3Ds.ContainsKey(rowKeyValue)
        End Function
        Friend Function GetRowAppearance3DInternal(ByVal rowKeyValue As Integer) As Appearance3D
            Dim ret As Appearance3D = Nothing

            ' A row without an entry yields Nothing rather than an exception.
            If Me._appearance3Ds.TryGetValue(rowKeyValue, ret) Then
                Return ret
            Else
                Return Nothing
            End If
        End Function
        Friend Sub RemoveRowAppearance3DInternal(ByVal rowKeyValue As Integer)
            Me._appearance3Ds.Remove(rowKeyValue)
        End Sub
        Friend Function HasAppearance3DNodeOverrideInternal(ByVal rowKeyValue As Integer) As Boolean
            Return Me._appearance3DNodeOverrides.ContainsKey(rowKeyValue)
        End Function
        ''' <summary>
        ''' Get-or-create: merely reading a row's node override stores an empty one, after which
        ''' HasAppearance3DNodeOverrideInternal returns True for that row.
        ''' </summary>
        Friend Function GetRowAppearance3DNodeOverrideInternal(ByVal rowKeyValue As Integer) As Appearance3DNodeOverride
            Dim ret As Appearance3DNodeOverride = Nothing

            If Not Me._appearance3DNodeOverrides.TryGetValue(rowKeyValue, ret) Then
                ret = New Appearance3DNodeOverride()
                Me._appearance3DNodeOverrides.Add(rowKeyValue, ret)
            End If

            Return ret
        End Function
        Friend Sub RemoveAppearance3DNodeOverrideInternal(ByVal rowKeyValue As Integer)
            ' Removing a row that has no entry does nothing, since Dictionary.Remove simply
            ' returns False.
            Me._appearance3DNodeOverrides.Remove(rowKeyValue)
        End Sub

        ''' <summary>
        ''' Explicitly retrieves the current 3D appearance info
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAppearance3DInfo() As Appearance3DInfo Implements IWithAppearance3D.GetAppearance3DInfo
            ' Starts from an empty info object and lets the resolution chain fill it in.
            Dim info As New Appearance3DInfo
            Me.ResolveAppearance3DInfo(info)
            Return info
        End Function
        ''' <summary>
        ''' The table's override is applied before the model, and the model is consulted only if the
        ''' override left some part of the info undefined.
        ''' </summary>
        Friend Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo) Implements IWithAppearance3D.ResolveAppearance3DInfo
            If Me.HasAppearance3DOverride Then
                Me.Appearance3DOverride.ResolveInfo(info)
                If info.DefinesAll Then Return
            End If

            Me.Appearance3DParent.ResolveAppearance3DInfo(info)
        End Sub

#End Region

#Region "Reference geometry 2D PER ROW - Appearance "
        ' Holds the information defining appearances

        Friend Sub RegisterRowAppearance2D(ByVal rowKeyValue As Integer, ByVal appearance As Appearance2D)
            ' Overwrites any 2D appearance previously stored for the row.
            Me._appearance2Ds(rowKeyValue) = appearance
        End Sub
        ''' <summary>
        ''' Checks if a row has a 2D appearance defined.
        ''' </summary>
        ''' <param name="rowKeyValue">The key of the row to check</param>
        ''' <returns>True if the row has a reference geometry 2D appearance.</returns>
        Friend Function HasAppearance2DInternal(ByVal rowKeyValue As Integer) As Boolean
            Return Me._appearance2Ds.ContainsKey(rowKeyValue)
        End Function
        Friend Function GetRowAppearance2DInternal(ByVal rowKeyValue As Integer) As Appearance2D
            Dim ret As Appearance2D = Nothing

            If Me._appearance2Ds.TryGetValue(rowKeyValue, ret) Then
                Return ret
            Else
                Return Nothing
            End If
        End Function
        Friend Sub RemoveRowAppearance2DInternal(ByVal rowKeyValue As Integer)
            Me._appearance2Ds.Remove(rowKeyValue)
        End Sub
        Friend Function HasAppearance2DNodeOverrideInternal(ByVal rowKeyValue As Integer) As Boolean
            Return Me._appearance2DNodeOverrides.ContainsKey(rowKeyValue)
        End Function
        ''' <summary>
        ''' Same get-or-create behaviour as the 3D variant: asking for a row's 2D node override
        ''' creates and stores an empty one.
        ''' </summary>
        Friend Function GetRowAppearance2DNodeOverrideInternal(ByVal rowKeyValue As Integer) As Appearance2DNodeOverride
            Dim ret As Appearance2DNodeOverride = Nothing

            If Not Me._appearance2DNodeOverrides.TryGetValue(rowKeyValue, ret) Then
                ret = New Appearance2DNodeOverride()
                Me._appearance2DNodeOverrides.Add(rowKeyValue, ret)
            End If

            Return ret

        End Function
        Friend Sub RemoveAppearance2DNodeOverrideInternal(ByVal rowKeyValue As Integer)
            Me._appearance2DNodeOverrides.Remove(rowKeyValue)
        End Sub

        ''' <summary>
        ''' Explicitly retrieves the current 2D appearance info
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAppearance2DInfo() As Appearance2DInfo Implements IWithAppearance2D.GetAppearance2DInfo
            Dim info As New Appearance2DInfo
            Me.ResolveAppearance2DInfo(info)

            Return info

        End Function
        ''' <summary>
        ''' Resolves the current 2D appearance info
        ''' </summary>
        ''' <param name="info">Retrieves the current appearance into this info object</param>
        ''' <remarks>This function is used to implement the appearance lookup</remarks>
        Friend Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo) Implements IWithAppearance2D.ResolveAppearance2DInfo
            ' Same order as the 3D path: the table's override first, then the model, which is
            ' skipped once everything is defined.
            If Me.HasAppearance2DOverride Then
                Me.Appearance2DOverride.ResolveInfo(info)
                If info.DefinesAll Then Return
            End If

            Me.Appearance2DParent.ResolveAppearance2DInfo(info)
        End Sub

#End Region

#Region " Reference geometry PER ROW - Serialization "

        ''' <summary>
        ''' Header layout: table key, source identity key, table type byte, referenced-by flag, the
        ''' other identities, classifications, then the 2D and 3D override keys, each preceded by a
        ''' presence flag.
        ''' </summary>
        Friend Sub WriteTableHeader(ByVal writer As StreamSectionWriter)

            writer.WriteInt32(Me.KeyValue)
            writer.WriteInt32(Me.SourceIdentity.KeyValue)
            writer.WriteByte(CByte(Me.TableType))
            writer.WriteBoolean(Me.AllowReferencedBy)
            ' The count leaves out the source identity, whose key is already written above, and
            ' the loop skips it: three identities produce a count of 2 followed by two keys.
            writer.WriteInt32(Me.Identities.Count - 1)

            For Each itm In Me.Identities
                If Not itm.Key = Me.SourceIdentity.Key Then
                    writer.WriteInt32(itm.KeyValue)
                End If
            Next

            ' Classifications are written as a count followed by one key each, so a table without
            ' any writes just 0.
            writer.WriteInt32(Me.Classifications.Count)

            For Each cat In Me.Classifications
                writer.WriteInt32(cat.GetKey)
            Next

            ' A False flag stands for no override, and only a True flag is followed by the
            ' appearance key.
            If Me.HasAppearance2DOverride Then
                writer.WriteBoolean(True)
                writer.WriteString(Me.Appearance2DOverride.Key)
            Else
                writer.WriteBoolean(False)
            End If

            If Me.HasAppearance3DOverride Then
                writer.WriteBoolean(True)
                writer.WriteString(Me.Appearance3DOverride.Key)
            Else
                writer.WriteBoolean(False)
            End If

        End Sub

        ''' <summary>
        ''' Layout per column: key, source identity key, a nested section whose content depends on
        ''' the column kind, then the non-source identities and the classifications, following the
        ''' same count-then-keys pattern as the header.
        ''' </summary>
        Friend Sub WriteTableColumns(ByVal writer As StreamSectionWriter)

            writer.WriteInt32(Me.KeyValue)
            writer.WriteInt32(Me.Columns.Count)

            For Each cln In Me.Columns

                ' Write column information
                writer.WriteInt32(cln.KeyValue)
                writer.WriteInt32(cln.SourceIdentity.KeyValue)

                Select Case cln.ColumnType
                    Case ColumnType.ReferencedBy
                        Dim refByCln As ReferencedByColumn = DirectCast(cln, ReferencedByColumn)
                        ' Each column kind writes its extra data into its own nested section on
                        ' writer, and that section is disposed before the column's identities go
                        ' to the outer writer.
                        Dim clnData As New StreamSectionWriter(23, writer)
                        clnData.WriteInt32(refByCln.ReferencedByType)
                        ' How many keys follow the referenced-by type depends on the type: one for
                        ' table identity with any column, two for the identity or classification
                        ' combinations.
                        Select Case refByCln.ReferencedByType
                            Case ReferencedByColumnType.TableIdentityAnyColumn
                                clnData.WriteInt32(refByCln.ReferencedByTableIdentity.KeyValue)
                            Case ReferencedByColumnType.TableIdentityColumnIdentity
                                clnData.WriteInt32(refByCln.ReferencedByTableIdentity.KeyValue)
                                clnData.WriteInt32(refByCln.ReferencedByColumnIdentity.KeyValue)
                            Case ReferencedByColumnType.TableClassificationColumnIdentity
                                clnData.WriteInt32(refByCln.ReferencedByTableClassification.GetKey)
                                clnData.WriteInt32(refByCln.ReferencedByColumnIdentity.KeyValue)
                            ' AnyTableAnyColumn needs nothing beyond the type value already
                            ' written.
                            Case ReferencedByColumnType.AnyTableAnyColumn
                        End Select
                        clnData.Dispose()
                    Case ColumnType.MeasureValue
                        Dim msrCln As MeasureValueColumnBase = DirectCast(cln, MeasureValueColumnBase)
                        Dim clnData As New StreamSectionWriter(22, writer)

                        ' Measure columns write no column type; the section itself tells them
                        ' apart, and it carries aggregation, unit type and unit symbol.
                        clnData.WriteInt32(cln.AggregationType)
                        clnData.WriteInt32(msrCln.UnitType)
                        ' Without a unit override an empty string is written in place of the
                        ' symbol.
                        If msrCln.HasUnitOverride Then clnData.WriteString(msrCln.Unit.UnitSymbol) Else clnData.WriteString(String.Empty)
                        clnData.Dispose()
                    Case Else
                        Dim clnData As New StreamSectionWriter(21, writer)

                        ' All other kinds store the column type and aggregation type so the reader
                        ' can rebuild the right column class.
                        clnData.WriteInt32(cln.ColumnType)
                        clnData.WriteInt32(cln.AggregationType)
                        clnData.Dispose()
                End Select

                ' Same pattern as the table header: the count excludes the source identity, and
                ' the loop below skips it.
                writer.WriteInt32(cln.Identities.Count - 1)

                For Each itm In cln.Identities
                    If Not itm.Key = cln.SourceIdentity.Key Then
                        writer.WriteInt32(itm.KeyValue)
                    End If
                Next
                writer.WriteInt32(cln.Classifications.Count)
                For Each cat In cln.Classifications
                    writer.WriteInt32(cat.GetKey)
                Next

            Next

        End Sub

        ''' <summary>
        ''' Per-row block: row key, then presence flags for the 3D and 2D overrides, the node
        ''' overrides and the 3D and 2D actor lists, each followed by its data when set.
        ''' </summary>
        Friend Sub WriteTableReferenceGeometry3D(ByVal writer As StreamSectionWriter)

            Dim previousRowKeyValue As Integer

            writer.WriteInt32(Me.KeyValue)

            ' Starting at -1 means the first row key must be 0 or greater to pass the order check.
            previousRowKeyValue = -1

            writer.WriteInt32(Me.Rows.Count)

            For Each rw As Row In Me.Rows
                Dim rowKeyValue = rw.KeyValue

                ' Row keys must rise strictly: 1, 2, 5 passes, while 1, 3, 3 throws at the second
                ' 3, and a repeated or falling key stops the export.
                If rowKeyValue <= previousRowKeyValue Then
                    ' This is a belt-and-braces check to avoid exporting
                    ' a file that cannot be read by the importer.
                    Throw New ArgumentException($"Table {Me.Name} has rows out of order at rowKeyValue {rowKeyValue}, previous value was {previousRowKeyValue}!")
                Else
                    previousRowKeyValue = rowKeyValue
                End If

                writer.WriteInt32(rowKeyValue)

                ' 3D appearance
                If Not rw.HasAppearance3DOverride Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)
                    writer.WriteString(rw.Appearance3DOverride.Key)
                End If

                ' 3D appearance node
                If Not rw.HasAppearance3DNodeOverride Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)
                    ' The 3D node override writes itself with SerializeToCubeStream, while the 2D
                    ' one below uses WriteContent.
                    rw.Appearance3DNodeOverride.SerializeToCubeStream(writer)
                End If

                ' 2D appearance
                If Not rw.HasAppearance2DOverride Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)
                    writer.WriteString(rw.Appearance2DOverride.Key)
                End If

                ' 2D appearance node
                If Not rw.HasAppearance2DNodeOverride Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)
                    rw.Appearance2DNodeOverride.WriteContent(writer)
                End If

                ' ReferenceGeometry3D - RowReferenceGeometry3D
                If Not rw.HasActors3D Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)

                    ' The actor count comes before the keys so a reader knows how many integers to
                    ' read.
                    writer.WriteInt32(rw.ReferenceGeometry3D.ActorCount)

                    For Each actorKey In rw.ReferenceGeometry3D.ActorKeys
                        writer.WriteInt32(actorKey.Value)
                    Next
                End If

                ' ReferenceGeometry2D - RowReferenceGeometry2D
                If Not rw.HasActors2D Then
                    writer.WriteBoolean(False)
                Else
                    writer.WriteBoolean(True)

                    writer.WriteInt32(rw.ReferenceGeometry2D.ActorCount)

                    For Each actorKey In rw.ReferenceGeometry2D.ActorKeys
                        writer.WriteInt32(actorKey.Value)
                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Per row: row key, the number of kept cells, then for each cell its column key, type name
        ''' and status, plus the value when the status is Available.
        ''' </summary>
        Friend Sub WriteTableReferenceData(ByVal writer As StreamSectionWriter)
            Dim pairs As List(Of Cell)

            writer.WriteInt32(Me.KeyValue)
            writer.WriteInt32(Me.Rows.Count)

            For Each rw In Me.Rows

                writer.WriteInt32(rw.KeyValue)
                ' Sized to the full cell count since at most every cell is kept.
                pairs = New List(Of Cell)(rw.Cells.Count)

                ' Collecting allowed cells
                For Each rowCell In rw.Cells
                    ' ReferencedBy cells are never written; Unavailable cells are dropped
                    ' entirely.
                    If rowCell.Column.ColumnType = ColumnType.ReferencedBy Then Continue For
                    If rowCell.Status = CellStatus.Unavailable Then Continue For

                    ' An Available cell is kept only when its value holds at least one item, while
                    ' a cell with any other status is kept without a value.
                    If rowCell.Status = CellStatus.Available Then
                        If rowCell.Value.Count > 0 Then
                            pairs.Add(rowCell)
                        End If
                    Else
                        pairs.Add(rowCell)
                    End If
                Next

                ' The count is written after filtering, so it matches the number of pairs that
                ' follow exactly.
                writer.WriteInt32(pairs.Count)

                For Each pair In pairs
                    writer.WriteInt32(pair.Column.KeyValue)
                    writer.WriteString(pair.TypeName)
                    writer.WriteInt32(pair.Status)
                    If pair.Status = CellStatus.Available Then
                        ' Only Available cells carry a value, so the reader must check the status
                        ' before reading one.
                        pair.Value.AppendToStreamSection(writer, True)
                    End If
                Next
            Next

        End Sub

#End Region

        ''' <summary>
        ''' Each table kind decides for itself what counts as empty.
        ''' </summary>
        Public MustOverride ReadOnly Property IsEmpty As Boolean

        ''' <summary>
        ''' WriteTableHeader stores this as a single byte, so the values must fit in 0 to 255.
        ''' </summary>
        Public MustOverride ReadOnly Property TableType As TableType

        ''' <summary>The table's rows; each table kind keeps them in its own row collection.</summary>
        Public MustOverride ReadOnly Property Rows As TableRowCollection


        ''' <summary>
        ''' The Integer overload is Friend and serves internal callers that already hold a raw row
        ''' key value.
        ''' </summary>
        Friend MustOverride Function TryGetRow(ByVal rowKeyValue As Integer, ByRef item As Row) As Boolean

        Public MustOverride Function TryGetRow(ByVal key As RowKey, ByRef item As Row) As Boolean

#Region " Appearance handling "


        Private _appearance3Ds As Dictionary(Of Integer, Appearance3D)
        Private _appearance3DNodeOverrides As Dictionary(Of Integer, Appearance3DNodeOverride)
        Private _appearance2Ds As Dictionary(Of Integer, Appearance2D)
        Private _appearance2DNodeOverrides As Dictionary(Of Integer, Appearance2DNodeOverride)

#End Region

        ''' <summary>
        ''' The base implementation does nothing; table kinds may override it.
        ''' </summary>
        Friend Overridable Sub WriteValueLists(ByVal item As Cell, ByVal value As ReferenceValueList)

        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Me.CheckDisposed()
                ' Name and Description both come from the source identity, so renaming that
                ' identity renames the table.
                Return Me._identities.SourceIdentity.Name
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Me.CheckDisposed()
                Return Me._identities.SourceIdentity.Description
            End Get
        End Property

        Public Overrides ReadOnly Property SourceIdentity As IdentityBase
            Get
                ' Unlike Name, this does not call CheckDisposed before reading the identities.
                Return Me._identities.SourceIdentity
            End Get
        End Property

        Friend ReadOnly Property IdentityCube As Cube Implements IIdentificationBase.Cube, IIdentifiable.IdentityCube
            Get
                ' Exposes the base class's Cube and Model under the identification interfaces.
                Return Me.Cube
            End Get
        End Property
        Friend ReadOnly Property IdentityModel As Model Implements IIdentificationBase.Model, IIdentifiable.IdentityModel
            Get
                Return Me.Model
            End Get
        End Property

        Private _duplicateIdentitiesPerModel As Dictionary(Of Integer, Integer)

        Friend Sub UnregisterIdentity(ByVal keyValue As Integer) Implements IIdentificationBase.UnregisterIdentity, IIdentityRegistry.UnregisterIdentity
            ' The model's identity registry is updated before the event is raised, so handlers
            ' already see the table removed from that identity's usage.
            Me.Model.Identities.RemoveUsedInTable(keyValue, Me.KeyValue)
            Me.Model.RaiseTableIdentityRemoved(Me, keyValue)
        End Sub

#Region " Object equality "
        Public Shared Operator <>(ByVal left As Table, ByVal right As Table) As Boolean
            ' Defined through the = operator, so the two always give opposite answers for the same
            ' pair.
            Return Not left = right
        End Operator
        Public Overrides Function GetHashCode() As Integer
            Me.CheckDisposed()
            ' Hashing the key matches Equals(Table), which also compares only keys, so a converted
            ' table hashes the same as its source.
            Return Me._key.GetHashCode()
        End Function
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Me.CheckDisposed()
            ' Any non-Table object, Nothing included, gives False.
            If TypeOf obj Is Table Then
                Return Me.Equals(DirectCast(obj, Table))
            Else
                Return False
            End If
        End Function
        Public Overloads Function Equals(ByVal obj As Table) As Boolean
            Me.CheckDisposed()
            If obj Is Nothing Then
                Return False
            Else
                ' Identity is decided by key alone: two distinct objects with the same key are
                ' equal.
                Return (Me._key = obj._key)
            End If
        End Function
#End Region

#Region " IWithAppearance3D Support "

        Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
            Get
                Me.CheckDisposed()
                ' The model is the only fallback for table appearances, and CheckDisposed runs
                ' first.
                Return Me.Model
            End Get
        End Property

        Public ReadOnly Property HasAppearance3DOverride As Boolean Implements IWithAppearance3D.HasAppearance3DOverride
            Get
                Return Me._appearance3DOverride IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance3DOverride As Appearance3D Implements IWithAppearance3D.Appearance3DOverride
            Get
                Return Me._appearance3DOverride
            End Get
        End Property
        ''' <summary>
        ''' The table's 3D override is only cleared here; it is set by members not in this file or
        ''' by the loaders.
        ''' </summary>
        Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
            If Me._appearance3DOverride IsNot Nothing Then
                Me._appearance3DOverride = Nothing
            End If
        End Sub
        Private _appearance3DOverride As Appearance3D

        ''' <summary>
        ''' The fallback works per property: an override that defines only a transparency still
        ''' takes its colour from the model.
        ''' </summary>
        Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor

            ' Without an override the parent decides
            If Me._appearance3DOverride Is Nothing Then Return Me.Appearance3DParent.TryGetAppearance3DColor(color)

            If Not Me._appearance3DOverride.DefinesColor Then
                Return Me.Appearance3DParent.TryGetAppearance3DColor(color)
            End If

            ' If the override defines a color - then use this
            color = Me.Appearance3DOverride.Color
            Return True
        End Function
        ''' <summary>
        ''' Follows the same per-property fallback as the colour lookup: the model answers whenever
        ''' the override is missing or defines no transparency.
        ''' </summary>
        Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency

            If Me._appearance3DOverride Is Nothing Then
                Return Me.Appearance3DParent.TryGetAppearance3DTransparency(transparency)
            End If

            If Not Me._appearance3DOverride.DefinesTransparency Then
                Return Me.Appearance3DParent.TryGetAppearance3DTransparency(transparency)
            End If

            transparency = Me.Appearance3DOverride.Transparency
            Return True

        End Function
#End Region

#Region " IWithAppearance2D Support "

        Public ReadOnly Property HasAppearance2DParent As Boolean Implements IWithAppearance2D.HasAppearance2DParent
            Get
                ' Always True, because every table has a model as its 2D parent.
                Return True
            End Get
        End Property
        Public ReadOnly Property Appearance2DParent As IWithAppearance2D Implements IWithAppearance2D.Appearance2DParent
            Get
                Me.CheckDisposed()
                Return Me.Model
            End Get
        End Property

        Public ReadOnly Property HasAppearance2DOverride As Boolean
            Get
                Return Me._appearance2DOverride IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance2DOverride As Appearance2D
            Get
                Return Me._appearance2DOverride
            End Get
        End Property
        ''' <summary>
        ''' Both checks run before the existing override is removed, so an invalid key throws and
        ''' leaves the current override unchanged.
        ''' </summary>
        Public Sub SetAppearance2DOverride(key As String) Implements IWithAppearance2D.SetAppearance2DOverride
            If String.IsNullOrEmpty(key) Then Throw New ArgumentException("Specified Appearance2D key is null or empty.", NameOf(key))
            If Not Me.Model.Cube.Appearances2D.ContainsKey(key) Then Throw New ArgumentException("The specified Appearances2D entry " & key & " does not exists. A set can be applied only with existing keys.", NameOf(key))

            ' If it already has an appearance, lets remove it before setting a new one.
            Me.RemoveAppearance2DOverride()

            ' Stores the cube's Appearance2D object itself, which WriteTableHeader later writes
            ' out by its Key.
            Me._appearance2DOverride = Me.Model.Cube.Appearances2D.Item(key)
        End Sub
        Public Sub RemoveAppearance2DOverride() Implements IWithAppearance2D.RemoveAppearance2DOverride
            If Me._appearance2DOverride IsNot Nothing Then
                Me._appearance2DOverride = Nothing
            End If
        End Sub
        Private _appearance2DOverride As Appearance2D


#End Region

#Region " 3D/2D Optimization "
        ''' <summary>
        ''' The base table has nothing to optimise and reports 0; table kinds override it to do the
        ''' work and return their own figure.
        ''' </summary>
        Public Overridable Function Optimize() As Long
            Return 0L
        End Function

#End Region

#Region "IDisposable Support"
        Public ReadOnly Property IsDisposed As Boolean
            Get
                ' Set only at the end of DisposeReleaseTable.
                Return Me._isDisposed
            End Get
        End Property
        Private _isDisposed As Boolean

        ''' <summary>
        ''' Initiates a dispose of the table when unloading the model.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overridable Sub DisposeReleaseTable()
            ' Clearing things
            Me._columns = Nothing
            ' Dropping the collections makes later use go through CheckDisposed or fail, instead
            ' of working on stale data.
            Me._identities = Nothing
            Me._classifications = Nothing
            Me._appearance3DOverride = Nothing

            ' DisposeBase runs after the references are dropped and before the flag is set, so
            ' IsDisposed stays False while the base class releases its part.
            Me.DisposeBase()

            ' Flag as disposed to prevent handling of the table.
            Me._isDisposed = True
        End Sub
#End Region

    End Class

End Namespace
