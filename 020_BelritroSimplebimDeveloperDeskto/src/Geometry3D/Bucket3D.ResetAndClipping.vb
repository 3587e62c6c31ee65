' Keeps a 3D bucket's per-viewport state: actor sets for selection, highlighting, overriding,
' locating and hyperlinks, per-actor materials, a geographic origin, and a table of named clipping
' planes. Reset and ResetVisible clear those sets to different depths, while ResetTransformations
' hands overridden actors back to the engine and marks the bucket for repositioning.
' Clipping-plane methods forward each request to the engine for this bucket's viewport and mirror
' successful additions in the local dictionary, which later removals walk to undo them in the
' engine.
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataTypes
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Geometry3D
    Partial Public Class Bucket3D

        Private m_Component As I3DComponent
        Private _viewport As Integer
        Private m_bucketIdentifier As IdentityBase
        Private m_Eastings As Double
        Private m_Northings As Double
        Private m_Elevation As Double
        ''' <summary>
        ''' Set only by setBIMBANGPoint, and the three coordinates above carry meaning only once
        ''' this is True.
        ''' </summary>
        Private m_hasOriginBIMBANG As Boolean

        ''' <summary>
        ''' Cleared by ResetTransformations so the offset can be applied again after a reset.
        ''' </summary>
        Private m_originOffsetHasBeenApplied As Boolean
        ''' <summary>
        ''' state of the bucket.
        ''' </summary>
        Private m_Located As ActorKeyValueCollection
        Private m_Overridden As ActorKeyValueCollection
        Private m_Selected As ActorKeyValueCollection
        Private m_Highlighted As ActorKeyValueCollection
        Private m_Hyperlinked As ActorKeyValueCollection
        Private m_ActorProperties As System.Collections.Generic.Dictionary(Of Integer, ActorMaterials)

        ' Clipping Planes
        Private m_ClippingPlanesEnabled As Boolean
        ''' <summary>
        ''' Stays Nothing until the first AddClippingPlane call; keys are plane IDs, each added with
        ''' the value False.
        ''' </summary>
        Private m_ClippingPlanes As System.Collections.Generic.Dictionary(Of String, Boolean)

        ''' <summary>
        ''' The current state
        ''' </summary>
        Private m_selectedClippingPlane As Integer
        ''' <summary>
        ''' Source of generated plane IDs; starts at 0 as a field default and is set back to 1 by
        ''' RemoveAllClippingPlanes.
        ''' </summary>
        Private m_selectedClippingPlaneCounter As Integer

        Private m_rewinder As Rewinder

        Private m_representation As RepresentationStyleType

        ''' <summary>
        ''' Change position should not influence change state when finished
        ''' </summary>
        Private m_status As StatusType
        Private m_positionChanged As Vector3

        Private m_hasTransformation As Boolean





#Region "Actor Properties"


        ''' <summary>
        ''' Add a new materials entry in the dictionary. 
        ''' This function throws an exception if there is an entry already with the same key.
        ''' </summary>
        Public Sub AddPropertiesForActor(actorkey As Integer, properties As ActorMaterials)
            Me.m_ActorProperties.Add(actorkey, properties)
        End Sub

#End Region


        Public Sub Reset()

            ' Clears all five actor sets but leaves m_ActorProperties, the BIMBANG origin and the
            ' clipping planes untouched.
            Me.m_Selected.Clear()
            Me.m_Highlighted.Clear()
            Me.m_Overridden.Clear()
            Me.m_Located.Clear()
            Me.m_Hyperlinked.Clear()

            Me.m_rewinder = New Rewinder(10)

            Me.m_representation = RepresentationStyleType.Selection

            ' Status, pending position change and the transformation flag go back to their
            ' defaults together with the undo-style Rewinder.
            Me.m_status = StatusType.NotDefined
            Me.m_positionChanged = New Vector3
            Me.m_hasTransformation = False

        End Sub

        ''' <summary>
        ''' Remove all selection, highlighting, overriding and other user related states but retain the located actors, hyperlinks, materials, etc.
        ''' </summary>
        Public Sub ResetVisible(inScopeActors As ActorKeyValueCollection)

            Me.m_Overridden.Clear()
            Me.m_Selected.Clear()
            Me.m_Highlighted.Clear()

            ' A fresh Rewinder replaces the old one, with the same capacity argument as in Reset.
            Me.m_rewinder = New Rewinder(10)

            For Each actorkey As Integer In Me.m_Located
                If inScopeActors.Contains(actorkey) Then
                    Me.m_Overridden.Remove(actorkey)
                End If
            Next actorkey


        End Sub

        Public Sub ResetTransformations(ByVal viewport As Integer)

            ' Only actors in the overridden set get their local transformation reset, on the
            ' viewport passed in rather than the bucket's own viewport field.
            For Each actorKey As Integer In Me.m_Overridden
                Me._engine3D.SetLocalTransformation(viewport, actorKey)
            Next

            ' After the per-actor resets the world transformation is reset and the engine is told
            ' the bucket needs positioning.
            Me._engine3D.ResetWorldTransformation(0.0)

            Me._engine3D.NeedsToBePositioned()

            Me.m_originOffsetHasBeenApplied = False

        End Sub

        ''' <summary>
        ''' Set the origin offset of the transformation of this bucket in relation to a BIMBANG coordinate system
        ''' </summary>
        Public Sub setBIMBANGPoint(x As Double, y As Double, z As Double)
            Me.m_Eastings = x
            Me.m_Northings = y
            Me.m_Elevation = z
            Me.m_hasOriginBIMBANG = True
        End Sub


        Public Function AddClippingPlane(clippingPlaneID As String, clippingPlaneNormal As Vector3, clippingPlanePoint As Vector3) As Boolean
            AddClippingPlane = False
            ' On the first plane (no dictionary yet), the dictionary is made and the component sets up
            ' clipping for this bucket's viewport before any plane is added.
            If Me.m_ClippingPlanes Is Nothing Then
                Me.m_ClippingPlanes = New System.Collections.Generic.Dictionary(Of String, Boolean)
                Me._engine3D.SetupClippingPlanesForBucket(Me._viewport)

            End If
            ' For a String, = Nothing is true for both Nothing and "", so either gets a generated
            ' ID; e.g. with the counter at 1 the plane is named "1" and the counter moves to 2.
            If clippingPlaneID = Nothing Then
                clippingPlaneID = m_selectedClippingPlaneCounter.ToString
                m_selectedClippingPlaneCounter += 1
            End If

            ' The engine's result decides whether the plane is recorded in the local dictionary.
            AddClippingPlane = Me._engine3D.AddClippingPlane(Me._viewport, clippingPlaneID, clippingPlaneNormal, clippingPlanePoint)

            If AddClippingPlane = True Then
                If Me.m_ClippingPlanes IsNot Nothing Then

                    ' A repeated ID is not added twice, so a second successful add with the same
                    ' ID still leaves one entry.
                    If Me.m_ClippingPlanes.ContainsKey(clippingPlaneID) = False Then
                        Me.m_ClippingPlanes.Add(clippingPlaneID, False)
                    End If

                End If
            End If

            ' Clipping is flagged as enabled even when the engine refused the plane.
            Me.m_ClippingPlanesEnabled = True


            Return AddClippingPlane
        End Function

        Public Function FlipClippingPlane(clippingPlaneID As String) As Boolean
            If m_ClippingPlanes IsNot Nothing AndAlso m_ClippingPlanes.ContainsKey(clippingPlaneID) Then
            End If
            'Not yet developed
            Return False
        End Function

        Public Sub RemoveSelectedClippingPlane()
            If m_ClippingPlanes IsNot Nothing Then
                ' Only a nonzero selection is acted on; its key is the decimal text of the index,
                ' the same form as generated IDs.
                If Me.m_selectedClippingPlane <> Nothing Then
                    If m_ClippingPlanes.ContainsKey(m_selectedClippingPlane.ToString) = True Then
                        ' The engine removal comes before the local removal, and both happen only
                        ' when the ID is tracked.
                        Me._engine3D.RemoveClippingPlane(Me._viewport, m_selectedClippingPlane.ToString)
                        m_ClippingPlanes.Remove(m_selectedClippingPlane.ToString)


                    End If
                End If
            End If
        End Sub

        Public Sub RemoveAllClippingPlanes()
            If m_ClippingPlanes IsNot Nothing Then
                For Each clippingPlaneID In m_ClippingPlanes.Keys
                    Me._engine3D.RemoveClippingPlane(Me._viewport, clippingPlaneID)
                Next
                ' Cleared after the loop, since removing keys while enumerating Keys would throw.
                Me.m_ClippingPlanes.Clear()
            End If
            ' Numbering of unnamed planes restarts at 1 here, whether or not any planes existed.
            Me.m_selectedClippingPlaneCounter = 1
        End Sub
        ''' <summary>
        ''' Showing and hiding frames goes straight to the engine, with no check that the ID is
        ''' tracked locally.
        ''' </summary>
        Public Sub ShowClippingPlaneFrame(clippingPlaneID As String)
            Me._engine3D.ShowClippingPlaneFrame(Me._viewport, clippingPlaneID)
        End Sub
        Public Sub HideClippingPlaneFrame(clippingPlaneID As String)
            Me._engine3D.HideClippingPlaneFrame(Me._viewport, clippingPlaneID)
        End Sub

    End Class
End Namespace
