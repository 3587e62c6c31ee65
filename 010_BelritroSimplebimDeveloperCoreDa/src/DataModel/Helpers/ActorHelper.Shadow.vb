Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DBManipulation
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Drawing

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region " Shadow "

        ''' <summary>
        ''' Pokusi se vytvorit instanci stinu (SHADOW_3D) pro jednu instanci AECModel.Actor.Item.
        ''' </summary>
        ''' <param name="owlModel">Pracovni model (verze modelu).</param>
        ''' <param name="firstItem">Prvni instance AECModel.Actor.Item.</param>
        ''' <param name="geometryName"></param>
        ''' <param name="includeNormalsToFaces"></param>
        ''' <param name="plane">Zvolena rovina pro projektovani.</param>
        ''' <param name="getGeometry"></param>
        ''' <param name="frontSide">Pokud je hodnota true, jedna se o celni stranu. V opacnem pripade se jedna o zadni stranu</param>
        ''' <param name="faces">Reprezentace geometrie.</param>
        ''' <param name="shadowInstance">Na vystupu je vraceno cislo instance typu SHADOW_3D.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Overloads Shared Function TryCreateShadow(ByVal owlModel As Int64, ByVal firstItem As Int64, _
                                                         ByVal geometryName As String, ByVal includeNormalsToFaces As Boolean, _
                                                         ByVal plane As Plane, ByVal getGeometry As Boolean, ByVal frontSide As Boolean, _
                                                         ByRef faces As System.Collections.Generic.List(Of Face), _
                                                         ByRef shadowInstance As Int64) As Boolean

            ' A single item is wrapped in a one-element array, so the shadow takes the
            ' single-instance path below and references the item without a collection.
            Dim items() As Int64 = {firstItem}

            Return TryCreateShadow(owlModel, items, geometryName, includeNormalsToFaces, plane, getGeometry, frontSide, faces, shadowInstance)
        End Function

        ''' <summary>
        ''' Pokusi se vytvorit instanci stinu (SHADOW_3D) pro instance AECModel.Actor.Item.
        ''' </summary>
        ''' <param name="owlModel">Pracovni model (verze modelu).</param>
        ''' <param name="instances">Pole instanci AECModel.Actor.Item.</param>
        ''' <param name="geometryName"></param>
        ''' <param name="plane">Zvolena rovina pro projektovani.</param>
        ''' <param name="getGeometry"></param>
        ''' <param name="frontSide">Pokud je hodnota true, jedna se o celni stranu. V opacnem pripade se jedna o zadni stranu</param>
        ''' <param name="faces">Reprezentace geometrie.</param>
        ''' <param name="shadowInstance">Na vystupu je vraceno cislo instance typu SHADOW_3D.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Overloads Shared Function TryCreateShadow(ByVal owlModel As Int64, ByVal instances() As Int64, _
                           ByVal geometryName As String, ByVal plane As Plane, ByVal getGeometry As Boolean, ByVal frontSide As Boolean, _
                           ByRef faces As System.Collections.Generic.List(Of Face), _
                           ByRef shadowInstance As Int64) As Boolean

            ' Normals are not included in the faces for this overload.
            Return TryCreateShadow(owlModel, instances, geometryName, False, plane, getGeometry, frontSide, faces, shadowInstance)
        End Function

        ''' <summary>
        ''' Pokusi se vytvorit instanci stinu (SHADOW_3D) pro instance AECModel.Actor.Item.
        ''' </summary>
        ''' <param name="owlModel">Pracovni model (verze modelu).</param>
        ''' <param name="instances">Pole instanci AECModel.Actor.Item.</param>
        ''' <param name="geometryName"></param>
        ''' <param name="includeNormalsToFaces"></param>
        ''' <param name="plane">Zvolena rovina pro projektovani.</param>
        ''' <param name="getGeometry"></param>
        ''' <param name="frontSide">Pokud je hodnota true, jedna se o celni stranu. V opacnem pripade se jedna o zadni stranu</param>
        ''' <param name="faces">Reprezentace geometrie.</param>
        ''' <param name="shadowInstance">Na vystupu je vraceno cislo instance typu SHADOW_3D.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Overloads Shared Function TryCreateShadow(ByVal owlModel As Int64, ByVal instances() As Int64, _
                            ByVal geometryName As String, ByVal includeNormalsToFaces As Boolean, _
                            ByVal plane As Plane, ByVal getGeometry As Boolean, ByVal frontSide As Boolean, _
                            ByRef faces As System.Collections.Generic.List(Of Face), _
                            ByRef shadowInstance As Int64) As Boolean

            Dim success As Boolean

            ' A zero model returns False before any kernel instance is created, leaving faces and
            ' shadowInstance unchanged.
            If owlModel = 0 Then
                success = False
                Return success
            End If

            Dim i As Integer = 0
            Dim hasInstance As Boolean = False
            ' One non-zero entry is enough to continue, and any zero entries are still passed to
            ' the kernel with the rest. An empty array returns False here.
            While i < instances.Length
                If instances(i) <> 0 Then
                    hasInstance = True
                    Exit While
                End If
                i += 1
            End While

            If Not hasInstance Then
                success = False
                Return success
            End If

            Dim shadowClass As Int64 = GeometryKernel.GetClassByName(owlModel, "")
            Dim planeClass As Int64 = GeometryKernel.GetClassByName(owlModel, "")
            Dim directionClass As Int64 = GeometryKernel.GetClassByName(owlModel, "")
            Dim collectionClass As Int64 = GeometryKernel.GetClassByName(owlModel, "")
            Dim objectsProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim valuesProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim directionProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            GeometryKernel.GetPropertyByName(owlModel, "")
            GeometryKernel.GetPropertyByName(owlModel, "")
            Dim sideProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim normalXProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim normalYProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim normalZProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim distanceProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim planeProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim objectProperty As Int64 = GeometryKernel.GetPropertyByName(owlModel, "")

            ' The projection direction is the plane normal negated. A normal of (0, 0, 1) gives a
            ' direction of (0, 0, -1).
            Dim directionValues(2) As Double
            directionValues(0) = -plane.Normal.Xn
            directionValues(1) = -plane.Normal.Yn
            directionValues(2) = -plane.Normal.Zn

            Dim planeInstance As Int64 = GeometryKernel.CreateInstance(planeClass, String.Empty)
            Dim shadow As Int64 = GeometryKernel.CreateInstance(shadowClass, String.Empty)
            Dim directionInstance As Int64 = GeometryKernel.CreateInstance(directionClass, String.Empty)

            ' Each plane coefficient is written as a single double (count 1). Only the direction
            ' below carries three values, with count 3.
            GeometryKernel.SetDataTypeProperty(planeInstance, normalXProperty, CObj(plane.Normal.Xn), 1L)
            GeometryKernel.SetDataTypeProperty(planeInstance, normalYProperty, CObj(plane.Normal.Yn), 1L)
            GeometryKernel.SetDataTypeProperty(planeInstance, normalZProperty, CObj(plane.Normal.Zn), 1L)
            GeometryKernel.SetDataTypeProperty(planeInstance, distanceProperty, CObj(plane.GetShortestDistanceToOrigin()), 1L)
            GeometryKernel.SetDataTypeProperty(directionInstance, valuesProperty, directionValues, 3L)

            ' Side value 1 selects the front side and 2 the back side.
            If frontSide Then
                GeometryKernel.SetDataTypeProperty(shadow, sideProperty, CObj(1L), 1L)
            Else
                GeometryKernel.SetDataTypeProperty(shadow, sideProperty, CObj(2L), 1L)
            End If

            Dim planeInstances() As Int64 = {planeInstance}
            Dim directionInstances() As Int64 = {directionInstance}

            ' A single instance is set directly as the shadow's object. Two or more are first
            ' placed in a collection instance holding all of them, with count instances.Length,
            ' and that collection becomes the object.
            If instances.Length = 1 Then
                GeometryKernel.SetObjectTypeProperty(shadow, objectProperty, instances, 1L)
            Else
                Dim collectionInstance As Int64 = GeometryKernel.CreateInstance(collectionClass, String.Empty)
                Dim collectionInstances() As Int64 = {collectionInstance}
                GeometryKernel.SetObjectTypeProperty(collectionInstance, objectsProperty, instances, CLng(instances.Length))
                GeometryKernel.SetObjectTypeProperty(shadow, objectProperty, collectionInstances, 1L)
            End If

            GeometryKernel.SetObjectTypeProperty(shadow, planeProperty, planeInstances, 1L)
            GeometryKernel.SetObjectTypeProperty(shadow, directionProperty, directionInstances, 1L)

            Dim vertices() As Double = Nothing
            Dim indices() As Integer = Nothing
            Dim faceIndices() As Integer = Nothing
            Dim lineIndices() As Integer = Nothing
            Dim vertexCount As Integer = 0
            Dim indexCount As Integer = 0
            Dim faceIndexCount As Integer = 0
            Dim lineIndexCount As Integer = 0

            GeometryKernel.GetFormat(owlModel, 32L)

            ' The shadow handle is returned before the geometry is read, so the caller receives it
            ' even when the function then returns False.
            shadowInstance = shadow

            If Not getGeometry Then
                success = True
                Return success
            End If

            If Not TryGetGeometryArraysForOwlInstance(owlModel, shadow, includeNormalsToFaces, vertexCount, indexCount, faceIndexCount, lineIndexCount, vertices, indices, faceIndices, lineIndices) Then
                success = False
                Return success
            End If

            Dim shadowFaces As System.Collections.Generic.List(Of Face) = Nothing
            ' faces is assigned only after both geometry steps succeed. On any False return it
            ' keeps whatever the caller passed in.
            If Not TryGetFaceObjects(vertices, faceIndices, faceIndexCount, includeNormalsToFaces, shadowFaces) Then
                success = False
                Return success
            End If

            faces = shadowFaces
            success = True
            Return success
        End Function

        ''' <summary>
        ''' Porovnava rozmery bounding boxu s rozmery bounding boxu aktora a oznaci osy, kde je rozdil mensi nez zadana hodnota.
        ''' </summary>
        ''' <param name="cType">Typ kontroly.</param>
        ''' <param name="cBoundingBAABB">Kontrolovany bounding box.</param>
        ''' <param name="cBallast">Minimalni rozmer.</param>
        ''' <param name="anyOutsiders">Nastaveno na true pro osu X.</param>
        ''' <param name="createLevelling">Nastaveno na true pro osu Y.</param>
        ''' <param name="lOnlyBoundingBs">Nastaveno na true pro osu Z.</param>
        ''' <returns>True, pokud je nastaven nektery z priznaku.</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Private Function TestShadowSafe(ByVal [cType] As ClippingPlanesCheckType, ByVal cBoundingBAABB As AxisAlignedBoundingBox, ByVal cBallast As Double, ByRef anyOutsiders As Boolean, ByRef createLevelling As Boolean, ByRef lOnlyBoundingBs As Boolean) As Boolean

            Dim result As Boolean
            Dim xDimBB As Double
            Dim yDimBB As Double
            Dim xDimBA As Double
            Dim yDimBA As Double
            Dim zDimBB As Double
            Dim zDimBA As Double
            Dim longestXYVector As Math.[Double].Vector3
            Dim coercedDimBB As Double
            Dim coercedDimBA As Double

            If [cType] <> ClippingPlanesCheckType.None Then

                ' A Z check measures only the X and Y extents, while XY and longestXY measure Z
                ' plus whichever horizontal axis the longest XY vector favours. None sets no flag
                ' at all.
                If [cType] = ClippingPlanesCheckType.Z Then
                    'X
                    xDimBB = cBoundingBAABB.XMax - cBoundingBAABB.XMin
                    'Y
                    yDimBB = cBoundingBAABB.YMax - cBoundingBAABB.YMin

                    xDimBA = mSurfaceSearchActor.AABB.XMax - mSurfaceSearchActor.AABB.XMin
                    yDimBA = mSurfaceSearchActor.AABB.YMax - mSurfaceSearchActor.AABB.YMin

                    ' This flags X when the box is thinner than cBallast or when the actor is
                    ' wider than the box by less than cBallast. With cBallast 0.1, box X 2.0 and
                    ' actor X 2.05, the difference is 0.05 and the flag is set. A box wider than
                    ' the actor gives a negative difference, which also sets the flag.
                    If xDimBB < cBallast OrElse xDimBA - xDimBB < cBallast Then
                        anyOutsiders = True
                    End If

                    If yDimBB < cBallast OrElse yDimBA - yDimBB < cBallast Then
                        createLevelling = True
                    End If
                End If

                If [cType] = ClippingPlanesCheckType.longestXY OrElse [cType] = ClippingPlanesCheckType.XY Then
                    'Z
                    zDimBB = cBoundingBAABB.ZMax - cBoundingBAABB.ZMin
                    zDimBA = mSurfaceSearchActor.AABB.ZMax - mSurfaceSearchActor.AABB.ZMin

                    If zDimBB < cBallast OrElse zDimBA - zDimBB < cBallast Then
                        lOnlyBoundingBs = True
                    End If

                    ' Only the relative size of the vector's X and Y components is used below, to
                    ' choose which horizontal axis to measure and flag.
                    longestXYVector = GetAABBLongestXYVector(New Math.[Double].Matrix4())
                    coercedDimBB = GetCoercedVector3D(cBoundingBAABB, longestXYVector)
                    coercedDimBA = GetCoercedVector3D(mSurfaceSearchActor.AABB, longestXYVector)

                    If coercedDimBB < cBallast OrElse coercedDimBA - coercedDimBB < cBallast Then
                        ' This uses the same strict comparison as GetCoercedVector3D, so the flag
                        ' lands on the axis that was actually measured. When |X| equals |Y|, both
                        ' pick Y.
                        If System.Math.Abs(longestXYVector.X) > System.Math.Abs(longestXYVector.Y) Then
                            anyOutsiders = True
                        Else
                            createLevelling = True
                        End If
                    End If
                End If

            End If

            ' The three flags are only ever set to True here, never cleared, so the caller must
            ' pass them in as False. A True left over from an earlier call makes the result True
            ' even when every axis passes.
            If anyOutsiders OrElse createLevelling OrElse lOnlyBoundingBs Then
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Returns the bounding box dimension along the longer XY component of the vector
        ''' </summary>
        ''' <param name="bAABB"></param>
        ''' <param name="eVector"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Private Function GetCoercedVector3D(ByVal bAABB As AxisAlignedBoundingBox, ByVal eVector As Math.[Double].Vector3) As Double

            Dim dimension As Double

            ' The comparison is strict, so a vector with equal X and Y magnitude measures the Y
            ' extent.
            If System.Math.Abs(eVector.X) > System.Math.Abs(eVector.Y) Then
                'X
                ' this is longer
                dimension = bAABB.XMax - bAABB.XMin
            Else
                'Y
                ' this is longer
                dimension = bAABB.YMax - bAABB.YMin
            End If

            Return dimension
        End Function

#End Region

    End Class

End Namespace
