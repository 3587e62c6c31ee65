Imports System.Collections.Concurrent
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry

    ''' <summary>
    ''' An enumerable collection of <see cref="Actor2D"/> depending on their associated <see cref="ReferenceGeometry2D"/> (it's parent).
    ''' </summary>
    ''' <remarks>Removing <see cref="Actor2D"/> objects from this collection where the <see cref="Actor2D.IsReferencedByRows"/> property equals <c>True</c> will cause a <see cref="InvalidOperationException"/>.</remarks>
    Public NotInheritable Class Actor2DCollection : Implements IEnumerable(Of Actor2D)

#Region "Constructor"

        Friend Sub New(parent As ReferenceGeometry2D)
            Me.Parent = parent
            _actors = New ConcurrentDictionary(Of Integer, Actor2D)
        End Sub

#End Region

#Region "Properties"

#Region "Parent"

        Public ReadOnly Property Parent As ReferenceGeometry2D

#End Region

#End Region

#Region "Methods"

#Region "Configuration"

        ''' <summary>
        ''' Sets the minimum allocation size of this collection.
        ''' </summary>
        ''' <param name="initialCapacity">The initial capacity of this collection in the number of allowed elements.</param>
        ''' <returns><c>True</c> if collection size was set. False otherwise.</returns>
        Public Function SetInitialCapacity(initialCapacity As Integer) As Boolean
            ' The dictionary is only replaced while empty, so no stored actors are lost. A
            ' negative capacity makes the ConcurrentDictionary constructor throw
            ' ArgumentOutOfRangeException.
            If _actors.Count <= 0 Then
                ' The concurrency level is fixed at 2. Only the initial capacity comes from the
                ' caller.
                _actors = New ConcurrentDictionary(Of Integer, Actor2D)(2, initialCapacity)
            Else
                Return False
            End If
            Return True
        End Function

#End Region

#Region "Create"

        ''' <summary>
        ''' Creates a new <see cref="Actor2D"/> object that isn't part of the <see cref="Cube"/> yet.
        ''' </summary>
        ''' <returns>The new <see cref="Actor2D"/> object.</returns>
        Public Function CreateActor() As Actor2D
            Return New Actor2D(Me)
        End Function


#End Region

#Region "Add"

        ''' <summary>
        ''' Adds an actor (preferably created using the <see cref="CreateActor"/> function) to the <see cref="Cube"/>.
        ''' </summary>
        ''' <param name="item">The <see cref="Actor2D"/> to add.</param>
        Public Sub Add(item As Actor2D)
            ' A duplicate key value makes TryAdd fail without an error. The existing actor stays,
            ' and no change notification is sent.
            If _actors.TryAdd(item.Key2Value, item) Then
                Parent.HandleActorChange(item, ActorChangeType.Added)
            End If
        End Sub

#End Region

#Region "Insert"

        ''' <summary>
        ''' Used to insert an <see cref="Actor2D"/> from a serialized <see cref="Cube"/> file. Will not raise the <see cref="Cube.ActorChanged"/> event.
        ''' </summary>
        ''' <param name="key">The unique key of the element.</param>
        ''' <param name="section">The <see cref="Belritro.Simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader"/> containing the information from the serialized <see cref="Cube"/> file.</param>
        ''' <param name="isInsert">When <c>True</c> only an <see cref="Actor2D"/> object will be created that isn't fully initialized with the <paramref name="section"/> content.</param>
        ''' <param name="cube">The <see cref="Cube"/> this element belongs to.</param>
        Friend Function Insert(key As Integer, section As Belritro.Simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, isInsert As Boolean, cube As Cube) As Actor2D
            ' No change notification is sent here, because this path rebuilds actors that already
            ' belonged to a stored cube.
            Dim actor As New Actor2D(Me, key, section, isInsert, cube)
            ' If the key value is already present, the existing actor is kept. The new actor is
            ' still returned, but it is not stored in the collection.
            _actors.TryAdd(actor.Key2Value, actor)
            Return actor
        End Function

#End Region

#Region "Access"

        ''' <summary>
        ''' Gets the <see cref="Actor2D"/> object with the corresponding <paramref name="key"/> if it exists.
        ''' </summary>
        Default Public ReadOnly Property Item(key As Actor2DKey) As Actor2D
            Get
                Dim actor As Actor2D = Nothing
                ' A missing key returns Nothing rather than throwing, so callers must check the
                ' result.
                If _actors.TryGetValue(key.Value, actor) Then
                    Return actor
                End If
                Return Nothing
            End Get
        End Property

#Region "Count & Contains"

        ''' <summary>
        ''' Gets the number of elements within the collection.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _actors.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets if this collection contains an <see cref="Actor2D"/>  with the corresponding <paramref name="key"/>  attached.
        ''' </summary>
        ''' <param name="key">The <see cref="Actor2DKey"/> to check on if it is already in use.</param>
        Public ReadOnly Property Contains(key As Actor2DKey) As Boolean
            Get
                Return _actors.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Gets if this collection contains an <see cref="Actor2D"/>  with the corresponding <paramref name="keyValue"/>  attached.
        ''' </summary>
        ''' <param name="keyValue">The final <see cref="Integer"/> converted value of an <see cref="Actor2DKey"/> to check on if it is already in use.</param>
        Friend ReadOnly Property Contains(keyValue As Integer) As Boolean
            Get
                Return _actors.ContainsKey(keyValue)
            End Get
        End Property

#End Region

#Region "GetActor"

        ''' <summary>
        ''' Tries to get an <see cref="Actor2D"/> with the corresponding <paramref name="keyValue"/>.
        ''' </summary>
        ''' <param name="keyValue">The final <see cref="Integer"/> converted value of an <see cref="Actor2DKey"/> to check on if it is already in use.</param>
        ''' <param name="actor">The object to be used.</param>
        Public Function TryGetActor(keyValue As Integer, ByRef actor As Actor2D) As Boolean
            Return _actors.TryGetValue(keyValue, actor)
        End Function

        ''' <summary>
        ''' Tries to get an <see cref="Actor2D"/> with the corresponding <see cref="Actor2DKey"/> of the <paramref name="key"/>.
        ''' </summary>
        ''' <param name="key">The <see cref="Actor2D"/> to check on if it is already in use.</param>
        ''' <param name="actor">The object to be used.</param>
        Public Function TryGetActor(key As Actor2DKey, ByRef actor As Actor2D) As Boolean
            Return _actors.TryGetValue(key.Value, actor)
        End Function

#End Region

#End Region

#Region "Removal"

        ''' <summary>
        ''' Removes an actor from the <see cref="Cube"/> again.
        ''' </summary>
        ''' <param name="item">The <see cref="Actor2D"/> to remove.</param>
        ''' <returns><c>True</c> when the object was removed properly. <c>False</c> if the operation failed on the collection level.</returns>
        ''' <remarks>If <see cref="Actor2D.IsReferencedByRows">Actor2D.IsReferencedByRows</see> equals <c>True</c> a <see cref="InvalidOperationException"/> will be thrown.</remarks>
        ''' <exception cref="InvalidOperationException">Thrown when the <see cref="Actor2D.IsReferencedByRows">Actor2D.IsReferencedByRows</see> equals <c>True</c>.</exception>
        Public Function Remove(item As Actor2D) As Boolean
            ' The reference check comes before any removal, so a referenced actor is never taken
            ' out of the collection.
            Dim isReferenced As Boolean = item.IsReferencedByRows()

            If Not isReferenced Then
                Dim removed As Actor2D = Nothing
                ' The key is looked up through item.Key.Value. False means no actor with that key
                ' was present, for example after an earlier removal.
                If _actors.TryRemove(item.Key.Value, removed) Then
                    ' The actor is only destroyed after it has left the dictionary. The owner is
                    ' notified after it is destroyed.
                    item.FreeActor2D()
                    Parent.HandleActorChange(item, ActorChangeType.Removed)
                Else
                    Return False
                End If
            Else
                Throw New InvalidOperationException(My.Resources.LocalizedString.Actor2DCollection_InvalidOperationException)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Purges all actors which are not referenced.
        ''' </summary>
        ''' <returns>The number of purged actors from this collection.</returns>
        Public Function Purge() As Integer
            Dim purgeCount As Integer
            Dim actorsToPurge As New List(Of Actor2D)

            ' Candidates are gathered first and removed in a second pass.
            For Each kvp As KeyValuePair(Of Integer, Actor2D) In _actors
                Dim actor As Actor2D = kvp.Value
                If Not actor.IsReferencedByRows Then
                    actorsToPurge.Add(actor)
                End If
            Next

            For Each actor As Actor2D In actorsToPurge
                ' Remove checks the reference state again. An actor that gains a row reference
                ' after the first pass makes Remove throw, which ends the purge with that
                ' exception. Actors already removed stay removed.
                If Remove(actor) Then
                    ' Only successful removals are counted. An actor removed elsewhere in the
                    ' meantime is not counted.
                    purgeCount += 1
                End If
            Next

            Return purgeCount
        End Function

#End Region

#Region "Enumeration"

        ''' <summary>
        ''' Gets the enumerator for the collection.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Actor2D) Implements IEnumerable(Of Actor2D).GetEnumerator
            ' ConcurrentDictionary.Values returns a snapshot. Adds and removals made during
            ' enumeration are not seen.
            Return _actors.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Gets the enumerator for the collection.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#Region "Dispose"

        Public ReadOnly Property IsDisposed As Boolean

        Friend Sub Dispose()
            ' A second call to Dispose does nothing.
            If _isDisposed Then
                Return
            End If
            ' This clears the backing field of the read-only Parent property.
            _Parent = Nothing
            ' After disposal the dictionary is Nothing, so the collection members must not be used
            ' again.
            _actors = Nothing
            ' This sets the backing field of IsDisposed.
            _isDisposed = True
        End Sub

#End Region

#End Region

#Region "Fields"

        ''' <summary>
        ''' A concurrent collection which should provide good performance for adding/removing objects in parallel.
        ''' </summary>
        Private _actors As ConcurrentDictionary(Of Integer, Actor2D)

#End Region

    End Class

End Namespace
