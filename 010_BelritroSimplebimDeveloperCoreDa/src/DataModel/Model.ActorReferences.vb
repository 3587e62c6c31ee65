' Keeps per-model lookups from 3D and 2D actor IDs to the reference values (rows) that point at
' those actors, and manages this model's link to a 2D reference geometry held in the cube's
' repository. Friend Add/Remove methods keep each actor's list current, and the public
' GetRowsReferencing* queries read those lists, singly or merged over many keys. The 2D geometry
' is tracked only by its integer key, and the cube's repository is always asked before it is used.
' A small pair of members reports the model's 3D geometry offset, treating an all-zero vector as
' "no offset".
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units

#End Region 'Imports

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D
        Implements ReferenceGeometry.IWithAppearance2D
        Implements IComparable(Of Model)

        ''' <summary>
        ''' Maps an Actor3D ID to the reference values that point to it.
        ''' </summary>
        Private _actors3DHaveRefs As Dictionary(Of Integer, ReferenceValueList)

        ''' <summary>
        ''' Key of the linked 2D reference geometry in the cube's repository. A value of 0 means no
        ''' geometry is linked, and HasReferenceGeometry2D then reports False.
        ''' </summary>
        Private _reference2DID As Integer

        ''' <summary>
        ''' Maps an Actor2D ID to the reference values that point to it.
        ''' </summary>
        Private _actors2DHaveRefs As Dictionary(Of Integer, ReferenceValueList)

        ''' <summary>
        ''' Creates the actor-to-row lookups (Model.ReferenceGeometry3D.vb/.ActorReferences.vb fill and read them; nothing else creates them) and
        ''' starts without a 3D or 2D geometry (key 0 is never valid). Both constructors call it.
        ''' </summary>
        Private Sub InitReferenceGeometry()
            _referenceGeometry3DIndex = 0
            _reference2DID = 0
            _ReferencingActors = New Dictionary(Of Integer, ReferenceValueList)
            _actors3DHaveRefs = New Dictionary(Of Integer, ReferenceValueList)
            _actors2DHaveRefs = New Dictionary(Of Integer, ReferenceValueList)
        End Sub


        ''' <summary>
        ''' Adds New ReferenceGeometry 2D to the Repository
        ''' </summary>
        ''' <param name="lengthUnit"></param>
        ''' <returns></returns>
        Public Function AddNewReferenceGeometry2D(ByVal lengthUnit As LengthUnit) As ReferenceGeometry2D

            ' Fails fast on a disposed model before anything is added to the shared repository.
            Me.ThrowIfDisposed()

            Dim Geometry2D As ReferenceGeometry2D

            ' The repository creates the geometry and assigns its key. The cast holds because
            ' Geometry2D was the requested type.
            Geometry2D = CType(Me._cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry2D, lengthUnit), ReferenceGeometry2D)
            ' The key is stored before AddModel so that this model's later lookups resolve to the
            ' geometry it has just been registered with.
            Me._reference2DID = Geometry2D.Key.Value
            Geometry2D.AddModel(Me)

            Return Geometry2D

        End Function

        ''' <summary>
        ''' Indicates if there is actually a <see cref="ReferenceGeometry2D"/> present in the <see cref="Cube"/>.
        ''' </summary>
        Public ReadOnly Property HasReferenceGeometry2D As Boolean
            Get
                Me.ThrowIfDisposed()
                ' Checking the key first avoids a repository lookup when no geometry has been
                ' linked yet.
                Dim key As ReferenceGeometryKey = Me.ReferenceGeometry2DKey
                If Not key.IsValid Then
                    Return False
                End If
                ' A valid stored key can still be stale if the geometry was taken out of the
                ' repository, so membership is checked as well.
                If Me._cube.ReferenceGeometries.Contains(Me._reference2DID) = True Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Public ReadOnly Property ReferenceGeometry2DKey As ReferenceGeometryKey
            Get
                Me.ThrowIfDisposed()
                Return New ReferenceGeometryKey(Me._reference2DID)
            End Get
        End Property

        Public Property ReferenceGeometry2D As ReferenceGeometry2D
            Get
                Me.ThrowIfDisposed()

                ' Reading the property has a side effect: with no geometry present, it creates one
                ' in the model's current length unit and registers this model with it. A first
                ' read on a fresh model therefore returns a new, non-Nothing geometry.
                If Not Me.HasReferenceGeometry2D Then
                    Return AddNewReferenceGeometry2D(Me.Units.LengthUnit)
                End If
                Return DirectCast(Me._cube.ReferenceGeometries.Item(Me._reference2DID), ReferenceGeometry2D)
            End Get
            Set(value As ReferenceGeometry2D)
                ' When a geometry is already linked, the swap happens only if that geometry still
                ' lists this model. Otherwise the assignment leaves the link unchanged.
                If Me.HasReferenceGeometry2D Then
                    If Me._cube.ReferenceGeometries.Item(Me._reference2DID).GetModels().Contains(Me) Then
                        ' The model is detached from the old geometry before the key changes.
                        ' After the change, the old entry can no longer be found through
                        ' _reference2DID.
                        Me._cube.ReferenceGeometries.Item(Me._reference2DID).DeleteModel(Me)
                        Me._reference2DID = value.Key.Value
                        Me._cube.ReferenceGeometries.Item(Me._reference2DID).AddModel(Me)
                    End If
                Else
                    ' With nothing valid linked, the model simply attaches to the given geometry.
                    ' The geometry must already be in the cube's repository, because it is looked
                    ' up by its key.
                    Me._reference2DID = value.Key.Value
                    Me._cube.ReferenceGeometries.Item(Me._reference2DID).AddModel(Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Records that referenceValue points at the 3D actor with ID referenceID. The list is
        ''' created on the first reference, so a key is present in the map only while it has at
        ''' least one entry.
        ''' </summary>
        Friend Sub AddActor3DReference(ByVal referenceValue As CellValues.ReferenceValue, ByVal referenceID As Integer)
            Dim references As CellValues.ReferenceValueList = Nothing
            If Not Me._actors3DHaveRefs.TryGetValue(referenceID, references) Then
                references = New CellValues.ReferenceValueList()
                Me._actors3DHaveRefs.Add(referenceID, references)
            End If
            ' Duplicates are ignored, so adding the same reference twice leaves one entry.
            If references.Contains(referenceValue) Then Return
            references.Add(referenceValue)
        End Sub

        Friend Sub RemoveActor3DReference(ByVal referenceValue As CellValues.ReferenceValue, ByVal referenceID As Integer)
            Dim references As CellValues.ReferenceValueList = Nothing

            If Me._actors3DHaveRefs.TryGetValue(referenceID, references) Then
                ' The key is dropped once its last reference goes. This keeps _Contains and the
                ' ContainsKey checks in the queries true only for actors that are still
                ' referenced. Removing a value or ID that is not present does nothing.
                If references.Remove(referenceValue, True) AndAlso references.Count = 0 Then
                    Me._actors3DHaveRefs.Remove(referenceID)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Indicates whether any rows reference the given Actor3D.
        ''' </summary>
        Friend Function _Contains(ByVal item As Actor3D) As Boolean

            Me.ThrowIfDisposed()
            ' The lookup uses the actor's KeyValue, the same integer that AddActor3DReference
            ' stores under.
            Return _actors3DHaveRefs.ContainsKey(item.KeyValue)

        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the actor
        ''' </summary>
        ''' <param name="actorKeyValue">The actor key value.</param>
        ''' <returns><see cref="ReferenceValueList"/></returns>
        Public Function GetRowsReferencingActor(ByVal actorKeyValue As Integer) As ReferenceValueList

            Dim referenceValue As ReferenceValueList

            Me.ThrowIfDisposed()

            ' The raw integer is routed by whether it is a 3D or a 2D actor key. A value that is
            ' neither gets a new empty list, so callers never receive Nothing.
            If Me.IsActor3DKeyValue(actorKeyValue) Then
                Return GetRowsReferencingActor3D(New Actor3DKey(actorKeyValue))
            ElseIf Me.IsActor2DKeyValue(actorKeyValue) Then
                Return GetRowsReferencingActor2D(New Actor2DKey(actorKeyValue))
            End If

            referenceValue = New CellValues.ReferenceValueList

            Return referenceValue

        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the Actor3D
        ''' </summary>
        ''' <param name="key">The actor's key.</param>
        ''' <returns>A <see cref="ReferenceValueList"/>. Is never <c>Nothing</c></returns>
        Public Function GetRowsReferencingActor3D(ByVal key As Actor3DKey) As ReferenceValueList

            Dim referenceValue As ReferenceValueList

            Me.ThrowIfDisposed()

            ' A referenced actor gets back the list stored in the map rather than a new one, so
            ' changes made through the result affect later lookups. An unreferenced actor gets a
            ' fresh empty list.
            If Me._actors3DHaveRefs.ContainsKey(key.Value) Then
                referenceValue = Me._actors3DHaveRefs(key.Value)
            Else
                referenceValue = New CellValues.ReferenceValueList
            End If

            Return referenceValue
        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the actors
        ''' </summary>
        ''' <param name="actorKeyValues">The actor keys.</param>
        ''' <returns>A merged <see cref="ReferenceValueList"/>. Is never <c>Nothing</c></returns>
        Public Function GetRowsReferencingActors(actorKeyValues As IEnumerable(Of Integer)) As ReferenceValueList

            Dim referenceValue As CellValues.ReferenceValueList = Nothing

            Me.ThrowIfDisposed()

            Dim mergedReferenceValues As New CellValues.ReferenceValueList()

            ' Each key is looked up in the 3D map first and only then in the 2D map, so an ID
            ' present in both contributes only its 3D references. Unknown IDs are skipped, and an
            ' empty input yields an empty list.
            For Each actorKeyValue As Integer In actorKeyValues
                If Me._actors3DHaveRefs.TryGetValue(actorKeyValue, referenceValue) Then
                    mergedReferenceValues.Merge(referenceValue)
                ElseIf Me._actors2DHaveRefs.TryGetValue(actorKeyValue, referenceValue) Then
                    mergedReferenceValues.Merge(referenceValue)
                End If
            Next

            Return mergedReferenceValues

        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the Actor3D
        ''' </summary>
        ''' <param name="keys">The <see cref="Actor3DKeyCollection"/>.</param>
        ''' <returns>A merged <see cref="ReferenceValueList"/>. Is never <c>Nothing</c></returns>
        Public Function GetRowsReferencingActors3D(ByVal keys As Actor3DKeyCollection) As ReferenceValueList

            Dim referenceValue As CellValues.ReferenceValueList = Nothing

            Me.ThrowIfDisposed()

            Dim mergedReferenceValues As New CellValues.ReferenceValueList()

            ' Unlike GetRowsReferencingActors, only the 3D map is consulted. Results go into a new
            ' list, so the stored lists are not changed by the merge.
            For Each key As Actor3DKey In keys
                If Me._actors3DHaveRefs.TryGetValue(key.Value, referenceValue) Then
                    mergedReferenceValues.Merge(referenceValue)
                End If
            Next

            Return mergedReferenceValues

        End Function

        ''' <summary>
        ''' The 2D counterpart of AddActor3DReference, with the same rules: the list is created on
        ''' first use and duplicates are ignored.
        ''' </summary>
        Friend Sub AddActor2DReference(ByVal referenceValue As CellValues.ReferenceValue, ByVal referenceID As Integer)
            Dim references As CellValues.ReferenceValueList = Nothing
            If Not Me._actors2DHaveRefs.TryGetValue(referenceID, references) Then
                references = New CellValues.ReferenceValueList()
                Me._actors2DHaveRefs.Add(referenceID, references)
            End If
            If references.Contains(referenceValue) Then Return
            references.Add(referenceValue)
        End Sub

        Friend Sub RemoveActor2DReference(ByVal referenceValue As CellValues.ReferenceValue, ByVal referenceID As Integer)
            Dim references As CellValues.ReferenceValueList = Nothing

            If Me._actors2DHaveRefs.TryGetValue(referenceID, references) Then
                ' As with 3D, the key is dropped when its last reference is removed, so emptied
                ' actors stop counting as referenced.
                If references.Remove(referenceValue, True) AndAlso references.Count = 0 Then
                    Me._actors2DHaveRefs.Remove(referenceID)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Indicates whether any rows reference the given Actor2D.
        ''' </summary>
        Friend Function _Contains(ByVal item As Actor2D) As Boolean

            Me.ThrowIfDisposed()
            ' Reads item.Key.Value, where the 3D overload reads KeyValue. Both must match the ID
            ' that AddActor2DReference was given.
            Return _actors2DHaveRefs.ContainsKey(item.Key.Value)

        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the Actor2D
        ''' </summary>
        ''' <param name="key">The Actor2DKey.</param>
        ''' <returns>A <see cref="ReferenceValueList"/>. Is never <c>Nothing</c></returns>
        Public Function GetRowsReferencingActor2D(ByVal key As Actor2DKey) As ReferenceValueList

            Dim referenceValue As ReferenceValueList

            Me.ThrowIfDisposed()

            ' As with 3D, this returns the stored list itself when present, or a new empty list
            ' for an actor that has no references.
            If Me._actors2DHaveRefs.ContainsKey(key.Value) Then
                referenceValue = Me._actors2DHaveRefs(key.Value)
            Else
                referenceValue = New CellValues.ReferenceValueList
            End If

            Return referenceValue
        End Function

        ''' <summary>
        ''' iterates over the rows that referencing the Actor2D
        ''' </summary>
        ''' <param name="keys">The <see cref="Actor2DKeyCollection"/>.</param>
        ''' <returns>A merged <see cref="ReferenceValueList"/></returns>
        Public Function GetRowsReferencingActors2D(ByVal keys As Actor2DKeyCollection) As ReferenceValueList

            Dim referenceValue As CellValues.ReferenceValueList = Nothing

            Me.ThrowIfDisposed()

            Dim mergedReferenceValues As New CellValues.ReferenceValueList()

            ' Only the 2D map is searched, and keys with no references add nothing to the merged
            ' result.
            For Each key As Actor2DKey In keys
                If Me._actors2DHaveRefs.TryGetValue(key.Value, referenceValue) Then
                    mergedReferenceValues.Merge(referenceValue)
                End If
            Next

            Return mergedReferenceValues

        End Function

        Friend Function ValidateAppearance3DModelTypeMatch(ByVal appearance3D As Appearance3D) As Boolean

            Return True

        End Function

        Friend Function ValidateAppearance2DModelTypeMatch(ByVal appearance2D As Appearance2D) As Boolean

            Return True

        End Function

        Public ReadOnly Property HasGeometry3DOffset As Boolean
            Get
                Me.ThrowIfDisposed()

                ' The comparison is exact, so any non-zero component counts. For example, (0, 0,
                ' 0.5) gives True, and only (0, 0, 0) gives False.
                If Me._geometry3DOffset.X <> 0.0 OrElse _
                   Me._geometry3DOffset.Y <> 0.0 OrElse _
                   Me._geometry3DOffset.Z <> 0.0 Then

                    Return True
                End If

                Return False

            End Get
        End Property

        ''' <summary>
        ''' Same exact-zero test as HasGeometry3DOffset. On False, the caller's offset variable is
        ''' left as it was, so callers should rely on the return value rather than on the variable's
        ''' contents.
        ''' </summary>
        Public Function TryGetGeometry3DOffset(ByRef offset As Vector3) As Boolean
            Me.ThrowIfDisposed()

            If Me._geometry3DOffset.X <> 0.0 OrElse _
               Me._geometry3DOffset.Y <> 0.0 OrElse _
               Me._geometry3DOffset.Z <> 0.0 Then
                offset = Me._geometry3DOffset
                Return True
            Else
                Return False
            End If

        End Function

    End Class

End Namespace
