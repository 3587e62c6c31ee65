Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace Geometry3D
Partial Public Class Bucket3D

    ''' <summary>
    ''' This is the variable that holds the reference to the object in the control so that we can
    ''' call functions associated to the Actor. 
    ''' </summary>
    Private _3dscene As I3DComponent

    ''' <summary>
    ''' Identifies the column whose content is read from a row
    ''' </summary>
    Private m_ColumnIdentity As IdentityBase

    ''' <summary>
    ''' Holds a list of actor keys that indicate Visible 3D objects ONLY
    ''' in the current bucket
    ''' </summary>
    Private m_ActorKeyValuesView1 As ActorKeyValueCollection

    ''' <summary>
    ''' Holds a list of actor keys that indicate Included objects
    ''' in the current bucket
    ''' </summary>
    Private m_ActorKeyValuesIncluded As ActorKeyValueCollection

    ''' <summary>
    ''' Holds a list of actor keys that indicate highlighted
    ''' 3D objects in the current bucket
    ''' </summary>
    Private m_ActorKeyValuesHigh As ActorKeyValueCollection

    ''' <summary>
    ''' Holds a list of actor keys that form the current bucket
    ''' </summary>
    Private m_ActorKeyValues3D As ActorKeyValueCollection

    ''' <summary>
    ''' This is a map which gets the original colors for the actors in the current bucket
    ''' </summary>
    Private _mapActorColors As Dictionary(Of Integer, ActorMaterials)

    ''' <summary>
    ''' The current viewing style for 3D objects
    ''' </summary>
    Private LongRepresentationStyle As RepresentationStyleType

    ''' <summary>
    ''' Shared generator used to pick rotation speeds
    ''' </summary>
    Private Shared m_Random As New Random()



    'This function gets the normals for every visible actor in the bucket.
    'Normals that are already in the map are not added again.

    'This function gets the center of gravity of the bucket. 
    'It does so by averaging the centres of all the objects in the bucket.
    'Depending on the rotation mode, it also determines how fast each object rotates.
    Public Sub GetCenterofGravitySelected(ByVal viewport As Integer,
                                            ByRef rotationSpeeds As Dictionary(Of String, Integer),
                                            ByVal bimbangRotate As Integer,
                                            ByVal bimbangPointInUse As Boolean,
                                            ByRef COG_X As Double,
                                            ByRef COG_Y As Double,
                                            ByRef COG_Z As Double)

        ' Sums the centres of the selected actors. For rotation modes 1 and 2 it also records a
        ' speed for each actor.
        Dim xCentre As Double
        Dim yCentre As Double
        Dim zCentre As Double
        Dim transformation(2) As Double
        Dim dimension As Double
        Dim rnd As Integer
        Dim time1 As Date

        Dim counted As Integer
        ' Handle selected
        For Each actorKey As Integer In m_ActorKeyValues3D
            transformation = getTransformation(viewport, actorKey)
            ' Actors without a transformation add nothing to the sums and get no speed.
            If transformation Is Nothing Then Continue For
            counted += 1
            xCentre += transformation(0)
            yCentre += transformation(1)
            zCentre += transformation(2)

            If bimbangRotate = 1 Then
                'generate a random number that tells
                'us what speed to use for this actor
                time1 = Date.Now
                ' Next(0, 3) returns 0, 1 or 2 because its upper bound is exclusive, so mode 1
                ' picks one of the speeds 5, 30 or 100.
                rnd = m_Random.Next(0, 3)
                Select Case rnd
                    Case 0
                        ' rotationSpeeds.Add throws if the actor key is already present, so the
                        ' map must not already hold these actors.
                        rotationSpeeds.Add(actorKey.ToString, 5)
                    Case 1
                        rotationSpeeds.Add(actorKey.ToString, 30)
                    Case 2
                        rotationSpeeds.Add(actorKey.ToString, 100)
                End Select
            ElseIf bimbangRotate = 2 Then
                ' In mode 2 the speed comes from dimension. Below 50 gives 100, strictly between
                ' 50 and 200 gives 30, and anything else, including exactly 50 or 200, gives 5.
                If dimension < 50 Then
                    rotationSpeeds.Add(actorKey.ToString, 100)
                ElseIf dimension > 50 And dimension < 200 Then
                    rotationSpeeds.Add(actorKey.ToString, 30)
                Else
                    rotationSpeeds.Add(actorKey.ToString, 5)
                End If
            End If
        Next

        ' When a fixed point is in use, the COG arguments are left as the caller passed them, but
        ' the speeds above are still recorded.
        If bimbangPointInUse Then
            Exit Sub
        Else
            ' The centre is the plain mean. For example, x centres 0, 3 and 6 give COG_X = 9 / 3 =
            ' 3. With an empty collection this is 0 / 0, which gives NaN rather than an exception.
            COG_X = xCentre / counted
            COG_Y = yCentre / counted
            COG_Z = zCentre / counted
        End If


    End Sub

    'This function gets the center of gravity of the visible objects of the bucket. 
    'It does so by averaging the centres of all the visible objects.
    'Depending on the rotation mode, it also determines how fast each object rotates.
    Public Sub GetCenterofGravityVisible(ByVal viewport As Integer,
                                            ByRef rotationSpeeds As Dictionary(Of String, Integer),
                                            ByVal bimbangRotate As Integer,
                                            ByVal bimbangPointInUse As Boolean,
                                            ByRef COG_X As Double,
                                            ByRef COG_Y As Double,
                                            ByRef COG_Z As Double)

        Dim xCentre As Double
        Dim yCentre As Double
        Dim zCentre As Double
        Dim transformation(2) As Double
        Dim dimension As Double
        Dim rnd As Integer
        Dim time1 As Date

        Dim counted As Integer
        ' Handle Visible
        For Each actorKey As Integer In m_ActorKeyValuesView1
            ' Same rules as GetCenterofGravitySelected, applied to the visible actors.
            transformation = getTransformation(viewport, actorKey)
            If transformation Is Nothing Then Continue For
            counted += 1
            xCentre += transformation(0)
            yCentre += transformation(1)
            zCentre += transformation(2)

            If bimbangRotate = 1 Then
                'generate a random number that tells
                'us what speed to use for this actor
                time1 = Date.Now
                rnd = m_Random.Next(0, 3)
                Select Case rnd
                    Case 0
                        ' Add throws on a key already in rotationSpeeds, so the map must be free
                        ' of these actors.
                        rotationSpeeds.Add(actorKey.ToString, 5)
                    Case 1
                        rotationSpeeds.Add(actorKey.ToString, 30)
                    Case 2
                        rotationSpeeds.Add(actorKey.ToString, 100)
                End Select
            ElseIf bimbangRotate = 2 Then
                If dimension < 50 Then
                    rotationSpeeds.Add(actorKey.ToString, 100)
                ElseIf dimension > 50 And dimension < 200 Then
                    rotationSpeeds.Add(actorKey.ToString, 30)
                Else
                    rotationSpeeds.Add(actorKey.ToString, 5)
                End If
            End If
        Next

        ' With a fixed point in use, only the speeds are filled and the COG arguments stay
        ' unchanged.
        If bimbangPointInUse Then
            Exit Sub
        Else
            ' With no visible actors this is 0 / 0, so the centre becomes NaN.
            COG_X = xCentre / counted
            COG_Y = yCentre / counted
            COG_Z = zCentre / counted
        End If


    End Sub

    ''' <summary>
    ''' This function returns the number of selected objects in the bucket
    ''' </summary>
    ''' <returns></returns>
    Public Function NumberOfSelectedObjects() As Integer

        Return m_ActorKeyValues3D.Count

    End Function

    ''' <summary>
    ''' This function returns the number of highlighted objects in the bucket
    ''' </summary>
    ''' <returns></returns>
    Public Function NumberOfHighlightedObjects() As Integer

        Return m_ActorKeyValuesHigh.Count

    End Function

    ''' <summary>
    ''' This function returns the number of visible objects in the bucket
    ''' </summary>
    ''' <returns></returns>
    Public Function NumberOfVisibleObjects() As Integer

        Return m_ActorKeyValuesView1.Count


    End Function

    ''' <summary>
    ''' This function returns the number of included objects in the bucket
    ''' </summary>
    ''' <returns></returns>
    Public Function NumberOfIncludedObjects() As Integer

        Return m_ActorKeyValuesIncluded.Count


    End Function

    ''' <summary>
    ''' This function must retrieve all the colored Bucket items in the view1 collection
    ''' </summary>
    ''' <param name="mapActorMaterials"></param>
    ''' <returns></returns>
    Friend Function GetColoredView1(ByRef mapActorMaterials As Dictionary(Of Integer, ActorMaterials)) As Boolean

        Dim mapActorMaterialsView1 As Dictionary(Of Integer, ActorMaterials)

        'get the colors for the view1 actors
        mapActorMaterialsView1 = New Dictionary(Of Integer, ActorMaterials)
        ' Only visible actors that have stored materials are copied.
        For Each actorKeyLocal As Integer In Me.Visible
            Dim actorMaterialsLocal As ActorMaterials = Nothing
            If Me.Colors.TryGetValue(actorKeyLocal, actorMaterialsLocal) Then
                mapActorMaterialsView1.Add(actorKeyLocal, actorMaterialsLocal)
            End If
        Next
        'assign reference
        If mapActorMaterialsView1.Count <= 0 Then
            ' When no visible actor is coloured, False is returned and mapActorMaterials keeps
            ' whatever the caller passed in.
            Return False
        End If

        ' The argument is replaced by a new dictionary, not filled in place.
        mapActorMaterials = mapActorMaterialsView1

        'ok, success, we have colored items
        Return True


    End Function

    ''' <summary>
    ''' This function resets the material overrides in the bucket
    ''' </summary>
    ''' <param name="actorKey"></param>
    Protected Friend Sub ResetMaterialOverrides(ByRef actorKey As Integer)

        Dim actorMaterials As ActorMaterials

        ' Actors without stored materials get no colour reset.
        If _colors.ContainsKey(actorKey) Then
            '  let's get the color for this actor originally
            actorMaterials = _colors(actorKey)
            ' With no single material, the colours are kept per node, so each node map is reset in
            ' turn.
            If actorMaterials.Material2D Is Nothing Then
                Dim defaultMnodeMap As Double()

                'delete overrides for this actor
                For Each nodeMap In actorMaterials.NodeTofeatureMaterialsMap.Values
                    defaultMnodeMap = nodeMap
                    Me._engine3D.ResetColor(actorKey, defaultMnodeMap, False)
                Next
            Else
                'trivial case
                Me._engine3D.ResetColor(actorKey, actorMaterials.Material2D, False)
            End If
        End If

        ' in GHOST mode we need to restore the transparency
        If LongRepresentationStyle = RepresentationStyleType.Ghost Then
            ' This runs even for actors with no stored materials, so in Ghost mode every reset
            ' actor ends at transparency 0.1.
            Me._engine3D.SetTransparency(actorKey, 0.1, True)
        End If

    End Sub

    ''' <summary>
    ''' This function applies all the color overrides for the object in the Viewport
    ''' </summary>
    ''' <param name="actorKey"></param>
    Protected Friend Sub ApplyProperties(ByRef actorKey As Integer)

        Dim actorMaterials As ActorMaterials

        ' Unlike ResetMaterialOverrides, an actor with no stored materials gets neither a colour
        ' nor the Ghost transparency.
        If Me._colors.ContainsKey(actorKey) Then
            'get the original color for this actor
            actorMaterials = _colors(actorKey)
            'apply the color
            Me._engine3D.ApplyColor(actorKey, actorMaterials)
            If LongRepresentationStyle = RepresentationStyleType.Ghost Then
                'set the transparency
                Me._engine3D.SetTransparency(actorKey, 0.1, True)
            End If
        End If

    End Sub


    ''' <summary>
    ''' This function sets the transparency of the object in the Viewport
    ''' </summary>
    ''' <param name="actorKey"></param>
    ''' <param name="transparency"></param>
    ''' <param name="override"></param>
    Protected Friend Sub ApplyProperties(ByRef actorKey As Integer, transparency As Double, ByVal [override] As Boolean)


        'we need to setup the transparency
        Me._engine3D.SetTransparency(actorKey, transparency, [override])


    End Sub

    ''' <summary>
    ''' This function sets the color of the actor
    ''' </summary>
    ''' <param name="actorKey"></param>
    ''' <param name="color"></param>
    Protected Friend Sub setColor(ByRef actorKey As Integer, color As System.Drawing.Color)

        Me._engine3D.setcolor(actorKey, color)

    End Sub

End Class
End Namespace
