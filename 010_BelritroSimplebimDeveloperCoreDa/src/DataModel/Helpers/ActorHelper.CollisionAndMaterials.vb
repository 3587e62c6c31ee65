' Two groups of helpers share this part of ActorHelper. The first is a simplex step for collision
' detection. tetrahedron looks for a face at the newest point a that has the origin in front of
' it, and hands that face to checkTetrahedron. checkTetrahedron shrinks the simplex to an edge or
' a triangle, sets the next search direction, and returns the reduced simplex through its ByRef
' arguments. The second group builds flat Double arrays of material values: 3D arrays hold 15
' slots, and 2D arrays hold 18 slots with line colour, line weight and pattern.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper


#Region " means of collision detection "

    ''' <summary>
    ''' Tests the origin against the three faces that meet at a. The first face whose normal points
    ''' toward the origin goes to checkTetrahedron, which rewrites the simplex and dir through the
    ''' ByRef arguments; True only when no face does.
    ''' </summary>
    Public Function tetrahedron(
        ByRef a As Vector3,
        ByRef b As Vector3,
        ByRef c As Vector3,
        ByRef d As Vector3,
        ByRef nrPointsSimplex As Integer,
        ByRef dir As Vector3) As Boolean

        Dim ao As Vector3 = -a 'From the point A to the origin is simply the negative position of A
        Dim ab As Vector3
        Dim ac As Vector3
        Dim ad As Vector3

        Dim abc As Vector3
        Dim acd As Vector3
        Dim adb As Vector3

        'Get the edges
        ab = b - a
        ac = c - a

        'Get the faces
        abc = ab.Cross(ac)

        ' A positive dot product means the origin lies on the outer side of face abc, as the cross
        ' product's winding orients it.
        If (abc.Dot(ao) > 0) Then
            Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
        End If

        ' ad is computed only after the abc test fails.
        ad = d - a
        acd = ac.Cross(ad)

        ' The points and edges are renamed so that checkTetrahedron sees face acd as abc. b must
        ' take c's value before c is overwritten by d, or the old c is lost.
        If (acd.Dot(ao) > 0) Then
            b = c
            c = d
            ab = ac
            ac = ad
            abc = acd
            Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
        End If

        adb = ad.Cross(ab)

        ' Same renaming for face adb.
        If (adb.Dot(ao) > 0) Then
            ' c must copy b before b is overwritten by d.
            c = b
            b = d
            ac = ab
            ab = ad
            abc = adb
            Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
        End If

        ' The origin is on the inner side of, or on the plane of, all three faces through a, since
        ' a dot product of exactly 0 does not count as outside. The face bcd opposite a is not
        ' tested.
        Return True
    End Function

    ''' <summary>
    ''' Expects abc to be the normal of a face the origin lies in front of. It picks the edge region
    ''' or face region holding the origin, keeps only those points, sets dir and nrPointsSimplex,
    ''' and always returns False.
    ''' </summary>
    Public Function checkTetrahedron(
            ByRef a As Vector3, 'A IS ALWAYS THE LATEST ADDED POINT TO THE SIMPLEX
            ByRef b As Vector3,
            ByRef c As Vector3,
            ByRef d As Vector3,
            ByVal ao As Vector3,
            ByVal ab As Vector3,
            ByVal ac As Vector3,
            ByVal abc As Vector3,
            ByRef nrPointsSimplex As Integer,
            ByRef dir As Vector3) As Boolean

        ' ab × abc lies in the face plane and is perpendicular to edge ab. A positive dot product
        ' puts the origin past that edge, so the simplex is reduced to the segment stored in b and
        ' c.
        If (ab.Cross(abc).Dot(ao) > 0) Then
            c = b
            b = a
            dir = ab.Cross(ao)
            nrPointsSimplex = 2
            Return False
        End If

        ' This is the same test for edge ac. The kept pair is b = old a and c, which is unchanged.
        If (abc.Cross(ac).Dot(ao) > 0) Then
            b = a
            dir = ac.Cross(ao)
            nrPointsSimplex = 2
            Return False
        End If

        ' The origin is over the triangle itself. The points shift down one slot in the order d,
        ' c, b so that no value is overwritten before it is copied, and slot a is left free. The
        ' face normal becomes the new direction.
        d = c
        c = b
        b = a
        dir = abc
        nrPointsSimplex = 3
        Return False
    End Function



    Private Function getSupportPoint(aFaces As List(Of ReferenceGeometry.Face), dir As Vector3) As Vector3
        Return New Vector3
    End Function

#End Region

    ''' <summary>
    ''' The result always has 15 slots, whatever indexbase is. indexbase must therefore be 0 to 4,
    ''' or the write at indexbase + 10 throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function GetMaterialArray(appearance As Appearance3DInfo, indexbase As Integer) As Double()
        Dim material As Double() = New Double(14) {}

        Dim surfaceColor As Color = appearance.Color
        Dim diffuseColor As Color = appearance.DiffuseColor.Color
        Dim specularColor As Color = appearance.SpecularColor.Color
        Dim reflectionColor As Color = appearance.ReflectionColor.Color

        ' Each byte channel is divided by 255, and VB's / operator gives a Double in 0..1. For
        ' example, R = 128 gives about 0.502. The surface colour fills both the first and the
        ' second RGB triple.
        material(indexbase) = surfaceColor.R / 255
        material(indexbase + 1) = surfaceColor.G / 255
        material(indexbase + 2) = surfaceColor.B / 255
        material(indexbase + 3) = surfaceColor.R / 255
        material(indexbase + 4) = surfaceColor.G / 255
        material(indexbase + 5) = surfaceColor.B / 255

        ' Without a specular colour, slots indexbase+6..+8 keep the 0 from array creation.
        If appearance.DefinesSpecularColor Then
            material(indexbase + 6) = specularColor.R / 255
            material(indexbase + 7) = specularColor.G / 255
            material(indexbase + 8) = specularColor.B / 255
        End If

        material(indexbase + 9) = 0
        material(indexbase + 10) = appearance.Transparency.Value

        If indexbase = 0 Then
            material(indexbase + 14) = 0
        End If

        Return material
    End Function

    ''' <summary>
    ''' This has the same 15-slot layout as the Appearance3DInfo overload with indexbase 0, but no
    ''' specular colour. All slots other than the colour triples and transparency are written as 0
    ''' explicitly.
    ''' </summary>
    Public Shared Function GetMaterialArray(color As Color, transparency As Transparency) As Double()
        Dim material As Double() = New Double(14) {}
        material(0) = color.R / 255
        material(1) = color.G / 255
        material(2) = color.B / 255
        material(3) = color.R / 255
        material(4) = color.G / 255
        material(5) = color.B / 255
        material(6) = 0
        material(7) = 0
        material(8) = 0
        material(9) = 0
        material(10) = transparency.Value
        material(11) = 0
        material(12) = 0
        material(13) = 0
        material(14) = 0
        Return material
    End Function

    ''' <summary>
    ''' Slots 11 to 13 are not assigned, but they are already 0 from array creation, so the result
    ''' matches the Transparency overload.
    ''' </summary>
    Public Shared Function GetMaterialArray(color As Color, transparency As Double) As Double()
        Dim material As Double() = New Double(14) {}
        material(0) = color.R / 255
        material(1) = color.G / 255
        material(2) = color.B / 255
        material(3) = color.R / 255
        material(4) = color.G / 255
        material(5) = color.B / 255
        material(6) = 0
        material(7) = 0
        material(8) = 0
        material(9) = 0
        material(10) = transparency
        material(14) = 0
        Return material
    End Function

    ''' <summary>
    ''' Only the first leaf node is used. The method returns True as soon as it has built one
    ''' material. It returns False, leaving defaultMaterial unchanged, when the mother row is
    ''' missing or leafNodes is empty.
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared Function TryGetMaterialFor2D(modelview As ModelView, actorKey As Actor2DKey, leafNodes As ReadOnlyCollection(Of Geometry2DLeafNode), ByRef defaultMaterial As Double()) As Boolean
        Dim motherRow As RowView = Nothing
        motherRow = modelview.GetActor2DMotherRow(actorKey)
        If motherRow Is Nothing Then
            Return False
        End If

        For Each node As Geometry2DNodeBase In leafNodes
            Dim appearance As Appearance2DInfo = Nothing
            appearance = motherRow.GetAppearance2DNodeInfo(node.Key)

            Dim lineColor As Color = Color.Black
            Dim lineWeight As Double = 1
            ' With no pattern defined, the pair stays at -1 on and 1 off.
            Dim patternOn As Double = -1
            Dim patternOff As Double = 1

            If appearance IsNot Nothing Then
                If appearance.DefinesColor Then
                    lineColor = appearance.Color
                End If
                If appearance.DefinesLineWeight Then
                    lineWeight = appearance.LineWeight
                End If
                If appearance.DefinesLinePattern Then
                    appearance.LinePattern.GetPatternAsDoubles(patternOn, patternOff)
                End If
            End If

            ' The 18-slot 2D layout has zeros in 0-2, the line colour at 3-5, 1 at slot 10, the
            ' weight at 15, and pattern on and off at 16-17. With no appearance, the result is
            ' black, weight 1, and pattern -1/1.
            Dim material As Double() = New Double() {0, 0, 0, lineColor.R / 255, lineColor.G / 255, lineColor.B / 255, 0, 0, 0, 0, 1, 0, 0, 0, 0, lineWeight, patternOn, patternOff}
            defaultMaterial = material
            Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' material is assigned on every pass, so it ends up holding the last leaf node's material. It
    ''' is left unchanged if the actor key is unknown, the actor has no top node, or there are no
    ''' leaf nodes.
    ''' </summary>
    Public Shared Sub GetActorMaterials2D(modelview As ModelView, model As Model, actorKey As Integer, ByRef material As Double())
        Dim motherRow As RowView = Nothing
        motherRow = modelview.GetActor2DMotherRow(New Actor2DKey(actorKey))

        Dim actor As Actor2D = Nothing
        If Not model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor) Then
            Return
        End If

        Dim rootNode As Geometry2DNodeBase = Nothing
        rootNode = actor.TopNode
        If rootNode Is Nothing Then
            Return
        End If

        ' Each leaf node's key selects its own appearance from the mother row.
        Dim leafNodes As ReadOnlyCollection(Of Geometry2DLeafNode) = rootNode.GetLeafNoddes()

        For Each node As Geometry2DNodeBase In leafNodes
            Dim appearance As Appearance2DInfo = Nothing
            appearance = motherRow.GetAppearance2DNodeInfo(node.Key)

            Dim lineColor As Color = Color.Black
            Dim lineWeight As Double = 1
            Dim patternOn As Double = -1
            Dim patternOff As Double = 1

            If appearance IsNot Nothing Then
                If appearance.DefinesColor Then
                    lineColor = appearance.Color
                End If
                If appearance.DefinesLineWeight Then
                    lineWeight = appearance.LineWeight
                End If
                If appearance.DefinesLinePattern Then
                    appearance.LinePattern.GetPatternAsDoubles(patternOn, patternOff)
                End If
            End If

            Dim nodeMaterial As Double() = New Double() {0, 0, 0, lineColor.R / 255, lineColor.G / 255, lineColor.B / 255, 0, 0, 0, 0, 1, 0, 0, 0, 0, lineWeight, patternOn, patternOff}
            material = nodeMaterial
        Next
    End Sub

    ''' <summary>
    ''' This builds the same 18-slot layout as TryGetMaterialFor2D, but from a single Appearance2D.
    ''' A Nothing argument yields the defaults: black, weight 1, pattern -1/1.
    ''' </summary>
    Public Shared Function GetMaterialFor2D(appearance2D As Appearance2D) As Double()
        Dim lineColor As Color = Color.Black
        Dim lineWeight As Double = 1
        Dim patternOn As Double = -1
        Dim patternOff As Double = 1

        If appearance2D IsNot Nothing Then
            If appearance2D.DefinesColor Then
                lineColor = appearance2D.Color
            End If
            If appearance2D.DefinesLineWeight Then
                lineWeight = appearance2D.LineWeight
            End If
            If appearance2D.DefinesLinePattern Then
                appearance2D.LinePattern.GetPatternAsDoubles(patternOn, patternOff)
            End If
        End If

        Return New Double() {0, 0, 0, lineColor.R / 255, lineColor.G / 255, lineColor.B / 255, 0, 0, 0, 0, 1, 0, 0, 0, 0, lineWeight, patternOn, patternOff}
    End Function

End Class
End Namespace
