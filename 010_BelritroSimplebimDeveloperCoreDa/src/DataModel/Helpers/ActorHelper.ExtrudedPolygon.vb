' Builds an extruded polygon, optionally with openings, as a temporary instance in a geometry
' kernel model, then reads back its volume, area and face data. Each call opens its own model and
' applies an output format through SetFormatForOwlModelWithConceptualFaces. It then looks up the
' polygon class and its four properties by name, creates one instance, fills in its properties and
' queries the kernel. The plain overload forwards to the array overload with no openings. The
' other overload turns the face data into a List(Of Face) through CreateFacesFromGeometryArrays.
' Every return path closes the model it opened, so no model handle outlives a call.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers

Partial Public NotInheritable Class ActorHelper


    ''' <summary>
    ''' Passes Nothing for both opening arguments, so the callee skips its openings block and builds
    ''' a plain extrusion of points. The trailing array arguments select the array overload rather
    ''' than the List(Of Face) one.
    ''' </summary>
    Public Shared Function TryCreateExtrudedPolygon(ByVal geometryName As String, ByVal loadNormals As Boolean, ByVal extrudeLength As Double,
                                                    ByVal points() As Double, ByVal getGeometry As Boolean, ByVal calculateVolume As Boolean,
                                                    ByVal calculateArea As Boolean, ByRef volume As Double, ByRef area As Double,
                                                    ByRef numberOfIndices As Integer, ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer,
                                                    ByRef instanceVertices() As Double, ByRef instanceIndices() As Integer, ByRef instanceFaces() As Integer) As Boolean
        Return TryCreateExtrudedPolygonWithOpenings(geometryName, loadNormals, extrudeLength, points, Nothing, Nothing, getGeometry, calculateVolume,
                                                    calculateArea, volume, area, numberOfIndices, numberOfVertices, numberOfFaces,
                                                    instanceVertices, instanceIndices, instanceFaces)
    End Function

    ''' <summary>
    ''' Returns True only when getGeometry is set and TryGetFaces succeeds, while volume and area
    ''' are written whenever their flags are set. For example, calculateVolume True with getGeometry
    ''' False fills volume yet returns False, so callers must read the measures by their flags and
    ''' not by the return value.
    ''' </summary>
    Public Shared Function TryCreateExtrudedPolygonWithOpenings(ByVal geometryName As String, ByVal loadNormals As Boolean, ByVal extrudeLength As Double,
                                                                ByVal points() As Double, ByVal openingPoints() As Double, ByVal openingSizes() As Long,
                                                                ByVal getGeometry As Boolean, ByVal calculateVolume As Boolean, ByVal calculateArea As Boolean,
                                                                ByRef volume As Double, ByRef area As Double,
                                                                ByRef numberOfIndices As Integer, ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer,
                                                                ByRef instanceVertices() As Double, ByRef instanceIndices() As Integer, ByRef instanceFaces() As Integer) As Boolean
        Dim owlModel As Long = 0
        Dim polygonClass As Long = 0
        Dim instanceRef As Long = 0
        Dim extrudeLengthProperty As Long = 0
        Dim pointsProperty As Long = 0
        Dim openingPointsProperty As Long = 0
        Dim openingSizesProperty As Long = 0
        Dim indexCount As Integer = 0
        Dim vertexCount As Integer = 0
        Dim faceCount As Integer = 0

        ' A fresh model is opened for this call alone, and the format, which receives loadNormals,
        ' is set on it before any instance is created or queried.
        owlModel = GeometryKernel.OpenModel(IntPtr.Zero)
        SetFormatForOwlModelWithConceptualFaces(owlModel, loadNormals)

        ' Class and property handles are fetched from the model just opened and are used only with
        ' that model.
        polygonClass = GeometryKernel.GetClassByName(owlModel, "EXTRUDED_POLYGON_CLASS")
        extrudeLengthProperty = GeometryKernel.GetPropertyByName(owlModel, "EXTRUSION_LENGTH_PROPERTY")
        pointsProperty = GeometryKernel.GetPropertyByName(owlModel, "POINTS_PROPERTY")
        openingPointsProperty = GeometryKernel.GetPropertyByName(owlModel, "OPENING_POINTS_PROPERTY")
        openingSizesProperty = GeometryKernel.GetPropertyByName(owlModel, "OPENING_SIZES_PROPERTY")

        instanceRef = GeometryKernel.CreateInstance(polygonClass, String.Empty)

        ' The extrusion length goes through ByDefault and is passed with a count of 1, a single
        ' value. Points are passed with their full Length, so points must not be Nothing.
        GeometryKernel.SetDataTypeProperty(instanceRef, extrudeLengthProperty, ByDefault(extrudeLength), 1)
        GeometryKernel.SetDataTypeProperty(instanceRef, pointsProperty, points, points.Length)

        ' Openings are set only when both arrays are given, so one without the other is ignored
        ' and the polygon is built solid. The sizes are passed as Long values, unlike the Double
        ' coordinates.
        If openingPoints IsNot Nothing AndAlso openingSizes IsNot Nothing Then
            GeometryKernel.SetDataTypeProperty(instanceRef, openingPointsProperty, openingPoints, openingPoints.Length)
            GeometryKernel.SetDataTypeProperty(instanceRef, openingSizesProperty, openingSizes, openingSizes.Length)
        End If

        indexCount = 0
        vertexCount = 0
        faceCount = 0

        ' Volume and area are read from the instance directly and do not depend on getGeometry or
        ' on TryGetFaces.
        If calculateVolume Then
            volume = GeometryKernel.GetVolume(instanceRef, IntPtr.Zero, IntPtr.Zero)
        End If

        If calculateArea Then
            area = GeometryKernel.GetArea(instanceRef, IntPtr.Zero, IntPtr.Zero)
        End If

        ' AndAlso keeps TryGetFaces from running when getGeometry is False. The counts are copied
        ' out only after it succeeds, so on failure the ByRef counts keep whatever the caller
        ' passed in.
        If getGeometry AndAlso TryGetFaces(instanceRef, owlModel, True, indexCount, vertexCount, faceCount) Then
            numberOfVertices = vertexCount
            numberOfIndices = indexCount
            numberOfFaces = faceCount
            ' The model is closed on the success path here and on the failure path below, before
            ' either return.
            GeometryKernel.CloseModel(owlModel)
            Return True
        End If

        GeometryKernel.CloseModel(owlModel)
        Return False
    End Function

    ''' <summary>
    ''' Same construction as the array overload, but returns the faces as a List(Of Face). The faces
    ''' argument is assigned only when a non-empty list is produced. Otherwise it keeps its incoming
    ''' value and the result is False.
    ''' </summary>
    Public Shared Function TryCreateExtrudedPolygonWithOpenings(ByVal geometryName As String, ByVal loadNormals As Boolean, ByVal extrudeLength As Double,
                                                                ByVal points() As Double, ByVal openingPoints() As Double, ByVal openingSizes() As Long,
                                                                ByVal getGeometry As Boolean, ByVal calculateVolume As Boolean, ByVal calculateArea As Boolean,
                                                                ByRef volume As Double, ByRef area As Double,
                                                                ByRef numberOfIndices As Integer, ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer,
                                                                ByRef faces As List(Of Face)) As Boolean
        Dim owlModel As Long = 0
        Dim polygonClass As Long = 0
        Dim instanceRef As Long = 0
        Dim extrudeLengthProperty As Long = 0
        Dim pointsProperty As Long = 0
        Dim openingPointsProperty As Long = 0
        Dim openingSizesProperty As Long = 0
        Dim indexCount As Integer = 0
        Dim vertexCount As Integer = 0
        Dim faceCount As Integer = 0
        Dim facesList As List(Of Face) = Nothing

        owlModel = GeometryKernel.OpenModel(IntPtr.Zero)
        SetFormatForOwlModelWithConceptualFaces(owlModel, loadNormals)

        polygonClass = GeometryKernel.GetClassByName(owlModel, "EXTRUDED_POLYGON_CLASS")
        extrudeLengthProperty = GeometryKernel.GetPropertyByName(owlModel, "EXTRUSION_LENGTH_PROPERTY")
        pointsProperty = GeometryKernel.GetPropertyByName(owlModel, "POINTS_PROPERTY")
        openingPointsProperty = GeometryKernel.GetPropertyByName(owlModel, "OPENING_POINTS_PROPERTY")
        openingSizesProperty = GeometryKernel.GetPropertyByName(owlModel, "OPENING_SIZES_PROPERTY")

        instanceRef = GeometryKernel.CreateInstance(polygonClass, String.Empty)

        GeometryKernel.SetDataTypeProperty(instanceRef, extrudeLengthProperty, ByDefault(extrudeLength), 1)
        GeometryKernel.SetDataTypeProperty(instanceRef, pointsProperty, points, points.Length)

        If openingPoints IsNot Nothing AndAlso openingSizes IsNot Nothing Then
            GeometryKernel.SetDataTypeProperty(instanceRef, openingPointsProperty, openingPoints, openingPoints.Length)
            GeometryKernel.SetDataTypeProperty(instanceRef, openingSizesProperty, openingSizes, openingSizes.Length)
        End If

        If calculateVolume Then
            volume = GeometryKernel.GetVolume(instanceRef, IntPtr.Zero, IntPtr.Zero)
        End If

        If calculateArea Then
            area = GeometryKernel.GetArea(instanceRef, IntPtr.Zero, IntPtr.Zero)
        End If

        ' When no geometry is requested the call ends here and reports False, with volume and area
        ' already computed if their flags were set.
        If Not getGeometry Then
            GeometryKernel.CloseModel(owlModel)
            Return False
        End If

        indexCount = 0
        vertexCount = 0
        faceCount = 0

        If Not TryGetFaces(instanceRef, owlModel, True, indexCount, vertexCount, faceCount) Then
            GeometryKernel.CloseModel(owlModel)
            Return False
        End If

        facesList = Nothing
        ' The face count from TryGetFaces and loadNormals are passed in, and the list is built
        ' before CloseModel, while the kernel model is still open.
        facesList = CreateFacesFromGeometryArrays(faceCount, loadNormals, False)
        GeometryKernel.CloseModel(owlModel)

        ' Nothing and an empty list both count as failure, so a True result always comes with at
        ' least one face.
        If facesList Is Nothing OrElse facesList.Count <= 0 Then
            Return False
        End If

        faces = facesList
        Return True
    End Function




End Class

End Namespace
