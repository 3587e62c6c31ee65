Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports IfcInterop
Imports CoreApplication = Belritro.simplebim.Developer.Core.Application

Namespace IfcGeometryImport
    ''' <summary>
    ''' Turns one IFC product instance into a reference-geometry actor of the data model by driving
    ''' an IFC engine and a geometry kernel through shared static state. ConfigureGeometryClasses
    ''' must run first: it resolves class and property handles by name and sets the rounding
    ''' decimals used for bounding boxes. AddReferenceGeometry builds the placement matrix and tries
    ''' to reuse an actor keyed by mapped-item records or by a rounded bounding box and hash.
    ''' Otherwise it tessellates the instance, optionally regroups indices by conceptual face,
    ''' decimates it and adds a new actor. Geometry passes between steps in the SharedGeometryArrays
    ''' buffers, which are resized on demand and reused across calls.
    ''' </summary>
    Friend Class GeometryLoader
        ''' <summary>
        ''' Index count above which AddReferenceGeometry enlarges the shared instance buffers before
        ''' finalizeModelling. It is raised to each larger count it meets, so after one instance
        ''' with 3,000,000 indices a later one with 2,800,000 no longer triggers the resize. Being
        ''' Shared, the value persists between calls.
        ''' </summary>
        Friend Shared InstanceBufferThreshold As Long = 2500000

        Friend Shared LargeModelThreshold As Long = 3320000

        ''' <summary>
        ''' Decimal places passed to Math.Round when CalculateBoundingBox rounds vertex coordinates;
        ''' stays 0 until ConfigureGeometryClasses sets it from the model's length unit.
        ''' </summary>
        Friend Shared UnitScaleCode As Integer

        ''' <summary>
        ''' Geometry-kernel model handle obtained from the IFC model; the class and property handles
        ''' below are looked up against it and remain zero until ConfigureGeometryClasses has run.
        ''' </summary>
        Friend Shared ModelHandle As Long
        ''' <summary>
        ''' Compared with GetInstanceClass results in compact mode, where AddReferenceGeometry keeps
        ''' following the representation chain while the instance class equals this handle.
        ''' </summary>
        Friend Shared VoidContainerClass As Long
        ''' <summary>
        ''' When an entity yields no representation through ObjectTypeProperty, AddReferenceGeometry
        ''' retries through TypeDefinitionProperty only if the entity's class equals this handle.
        ''' </summary>
        Friend Shared ElementTypeClass As Long
        Friend Shared AggregationClass As Long
        Friend Shared ProductClass As Long
        Friend Shared SpaceClass As Long
        Friend Shared OpeningClass As Long
        Friend Shared ProjectionClass As Long
        Friend Shared PlacementProperty As Long
        ''' <summary>
        ''' Kernel property read from each entity with GetObjectTypeProperty to find the
        ''' representation instance that is tessellated.
        ''' </summary>
        Friend Shared ObjectTypeProperty As Long
        ''' <summary>
        ''' Fallback property tried for entities of ElementTypeClass that yield no representation
        ''' through ObjectTypeProperty.
        ''' </summary>
        Friend Shared TypeDefinitionProperty As Long
        Friend Shared NameProperty As Long

        ''' <summary>
        ''' SDAI primitive type codes handed to sdaiGetAttrBN, sdaiPutAttrBN and engiGetAggrElement
        ''' to tell the engine how to read or write a value; this class passes only the aggregate,
        ''' instance and real codes.
        ''' </summary>
        Private Const sdaiADB As Long = 1
        Private Const sdaiAGGR As Long = 2
        Private Const sdaiBINARY As Long = 3
        Private Const sdaiBOOLEAN As Long = 4
        Private Const sdaiENUM As Long = 5
        Private Const sdaiINSTANCE As Long = 6
        Private Const sdaiINTEGER As Long = 7
        Private Const sdaiLOGICAL As Long = 8
        Private Const sdaiREAL As Long = 9
        Private Const sdaiSTRING As Long = 10
        Private Const sdaiUNICODE As Long = 11

        ''' <summary>
        ''' All members are Shared, so the private constructor keeps the class from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Must precede any AddReferenceGeometry call, because the handles and UnitScaleCode it
        ''' fills are read there. Calling it again for another model overwrites all of them. At its
        ''' end it frees every handle pinned so far, including any left by other PinStringAddress
        ''' callers.
        ''' </summary>
        Friend Shared Sub ConfigureGeometryClasses(ByVal ifcModelID As Long, ByVal pDatacubeModel As Model)
            'Get references to the required classes.
            IfcEngine.owlGetModel(ifcModelID, ModelHandle)
            ' Each class name reaches the kernel as the address of a pinned, null-terminated UTF-8
            ' buffer from PinStringAddress; the buffers must stay pinned until every lookup in
            ' this method has finished.
            VoidContainerClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcRelVoidsElement"))
            ElementTypeClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcElementAssembly"))
            AggregationClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcRelAggregates"))
            ProductClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcObjectDefinition"))
            SpaceClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcOpeningElement"))
            OpeningClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcBuildingElementProxy"))

            ProjectionClass = GeometryKernel.GetClassByName(ModelHandle, PinStringAddress("IfcProject"))

            'Extract properties of relevance.
            PlacementProperty = GeometryKernel.GetPropertyByName(ModelHandle, PinStringAddress("IsDefinedBy"))
            ' Property lookups work the same way as the class lookups above and add to the same
            ' pinned-buffer list.
            ObjectTypeProperty = GeometryKernel.GetPropertyByName(ModelHandle, PinStringAddress("Decomposes"))
            TypeDefinitionProperty = GeometryKernel.GetPropertyByName(ModelHandle, PinStringAddress("IsDecomposedBy"))
            NameProperty = GeometryKernel.GetPropertyByName(ModelHandle, PinStringAddress("RelatedObjects"))
            ' Releasing the GCHandles only after the last lookup keeps every address valid while
            ' the kernel reads it; clearing the list stops a later call from freeing the same
            ' handles twice.
            PinnedStrings.ForEach(Sub(handle) handle.Free())
            PinnedStrings.Clear()

            'Number of decimals used when rounding vertex coordinates.
            If (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Foot) Then
                ' Decimals chosen per unit: metre 3, decimetre 2, centimetre 1 and millimetre 0
                ' all round to a millimetre, for example 1.23456 m becomes 1.235 and 12.3456 cm
                ' becomes 12.3. Foot keeps 0.001 ft, inch 0.1 in, and any other unit falls back to
                ' 3 decimals.
                UnitScaleCode = 3
            ElseIf (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Inch) Then
                UnitScaleCode = 1
            ElseIf (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Millimetre) Then
                UnitScaleCode = 0
            ElseIf (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Metre) Then
                UnitScaleCode = 3
            ElseIf (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Decimeter) Then
                UnitScaleCode = 2
            ElseIf (pDatacubeModel.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Centimetre) Then
                UnitScaleCode = 1
            Else
                UnitScaleCode = 3
            End If
        End Sub

        ''' <summary>
        ''' Returns True when actor3D ends up referring to an actor for the instance, reused or
        ''' newly built, and False when the instance yields no usable geometry.
        ''' actorTypeMeshGeometries must hold a dictionary at every index from 0 to 254, each with
        ''' an entry for bitField, because lookup and registration index it by hash bucket and
        ''' bitField directly. On the tessellation path with bVoids set, geometry is added to the
        ''' actor3D passed in, so the caller must supply one. bExtractTrimmedLoops selects the
        ''' decimation path and is cleared on the retry after a failed optimization.
        ''' </summary>
        Friend Shared Function AddReferenceGeometry(ByVal ifcInstanceID As Long, ByVal pDatacubeTable As Table,
           ByVal bitField As Long, ByRef actor3D As Actor3D, ByVal datamodel As Model,
           ByVal datacubeModelID As Long, ByVal bTriangulate As Boolean, ByVal vertexSizeFactor As Integer,
           ByVal bUnicode As Boolean, ByVal actorTypeMeshGeometries As Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))(),
           ByVal mappedItemIndex As Dictionary(Of ItemKeyTable.RecordCollection, ReferenceGeometryItemKey),
           ByVal bExtractTrimmedLoops As Boolean, ByVal polygonCruncher As PolygonCruncherWrapper.MyPolygonCruncher,
           ByVal bVoids As Boolean, ByRef translX As Double, ByRef translY As Double, ByRef translZ As Double,
           ByVal bExtractFaces As Boolean, ByVal ifcFileID As Long, ByVal bCompact As Boolean, ByVal circleSegmentCount As Integer) _
           As Boolean
            'BoundingBox = Min X, Y, Z, Max X, Y, Z.
            Dim boundingBox(5) As Double
            ' Stays a default Matrix4 when no placement is found; every returned actor gets this
            ' matrix, whether its geometry is reused or new.
            Dim transformMatrix As Matrix4 = Nothing
            ' Set only when a mapped-item key was built but has no actor yet, so the actor created
            ' below is also registered under that key in mappedItemIndex.
            Dim geometryMapping As Boolean = False
            Dim geometryMappingKey As ItemKeyTable.RecordCollection = Nothing
            ' Filled by DetachVoids and replayed by RestoreVoids; being local, each call restores
            ' exactly the elements it detached.
            Dim relVoidsElements As New List(Of Long)()
            Dim errorStatus As Boolean = False
            ' Receives an existing geometry key from either cache, which is turned into a new
            ' actor sharing that geometry.
            Dim visualItemLookup As ReferenceGeometryItemKey = Nothing
            Dim nReservedIndices As Long

            'Get setting of element's geometry
            IfcEngine.setFilter(datacubeModelID, 0, 0)
            ' Applies to the whole tessellation below; the filter reset just before it also undoes
            ' any (1, 1) filter that IsGroundProjection left from the previous instance.
            SetCircleSegments(pDatacubeTable, circleSegmentCount)

            ' When bVoids is set, every return below first calls RestoreVoids, so the engine model
            ' is put back before the next instance, including the retry path, which detaches again
            ' on re-entry.
            If bVoids Then
                DetachVoids(ifcInstanceID, relVoidsElements)
            End If

            Dim placement As Long = 0

            ' Compact mode looks one level deeper and takes the RelativePlacement of the
            ' instance's Mx attribute; otherwise the Mx attribute itself is the placement. In both
            ' modes a missing link leaves a default Matrix4.
            If bCompact Then
                Dim objectPlacement As Long = 0
                If IfcEngine.sdaiGetAttrBN(ifcInstanceID, "Mx", sdaiINSTANCE, objectPlacement) <> 0 Then
                    If IfcEngine.sdaiGetAttrBN(objectPlacement, "RelativePlacement", sdaiINSTANCE, placement) <> 0 Then
                        transformMatrix = GetPlacementMatrix(placement)
                        ' Rebuilds the matrix from the 16 values returned by Get(), in the same
                        ' order, so the actor receives a fresh Matrix4 holding the composed
                        ' placement.
                        transformMatrix = New Matrix4(transformMatrix.Get()(0), transformMatrix.Get()(1),
                            transformMatrix.Get()(2), transformMatrix.Get()(3), transformMatrix.Get()(4),
                            transformMatrix.Get()(5), transformMatrix.Get()(6), transformMatrix.Get()(7),
                            transformMatrix.Get()(8), transformMatrix.Get()(9), transformMatrix.Get()(10),
                            transformMatrix.Get()(11), transformMatrix.Get()(12), transformMatrix.Get()(13),
                            transformMatrix.Get()(14), transformMatrix.Get()(15))
                    Else
                        transformMatrix = New Matrix4()
                    End If
                Else
                    transformMatrix = New Matrix4()
                End If
            ElseIf IfcEngine.sdaiGetAttrBN(ifcInstanceID, "Mx", sdaiINSTANCE, placement) <> 0 Then
                transformMatrix = GetPlacementMatrix(placement)
                transformMatrix = New Matrix4(transformMatrix.Get()(0), transformMatrix.Get()(1),
                    transformMatrix.Get()(2), transformMatrix.Get()(3), transformMatrix.Get()(4),
                    transformMatrix.Get()(5), transformMatrix.Get()(6), transformMatrix.Get()(7),
                    transformMatrix.Get()(8), transformMatrix.Get()(9), transformMatrix.Get()(10),
                    transformMatrix.Get()(11), transformMatrix.Get()(12), transformMatrix.Get()(13),
                    transformMatrix.Get()(14), transformMatrix.Get()(15))
            Else
                transformMatrix = New Matrix4()
            End If

            ' In compact mode CheckMappedRepresentation only reports whether a RepresentationMap
            ' exists; it never fills geometryMappingKey and always returns False, so compact
            ' instances are matched only through the bounding-box cache, never through
            ' mappedItemIndex.
            Dim hasRepresentation As Boolean = False
            If bCompact Then
                CheckMappedRepresentation(ifcInstanceID, geometryMappingKey, bUnicode, hasRepresentation)
                If Not hasRepresentation Then
                    If bVoids Then
                        RestoreVoids(ifcInstanceID, relVoidsElements)
                    End If
                    Return False
                End If
            ElseIf ReadMappedItems(datacubeModelID, ifcInstanceID, geometryMappingKey, bUnicode, hasRepresentation) Then
                geometryMapping = True
                If mappedItemIndex.ContainsKey(geometryMappingKey) Then
                    visualItemLookup = mappedItemIndex(geometryMappingKey)
                    actor3D = datamodel.ReferenceGeometry.Actors.Add(visualItemLookup)
                    actor3D.SetTransformationMatrix(transformMatrix.Get())

                    If bVoids Then
                        RestoreVoids(ifcInstanceID, relVoidsElements)
                    End If

                    Return True
                End If
            ElseIf Not hasRepresentation Then
                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If
                Return False
            End If

            Dim nVertices As Long, nIndices As Long

            'Get shape representation
            IfcEngine.initializeModellingInstance(datacubeModelID, nVertices, nIndices, 0.0, ifcInstanceID)

            ' Both counts must be three or less, at most one triangle, for the instance to be
            ' dropped; it is released and a warning naming the file and table is reported. Three
            ' vertices with six indices still continue.
            If nVertices <= 3 AndAlso nIndices <= 3 Then
                'We need to release the instance we just initialized.
                IfcEngineInterop.FreeMemory(datacubeModelID)
                CoreApplication.ReportWarning(String.Format(FeatureFlags.StringLookup.GetString(2146), ifcFileID, pDatacubeTable.Name))
                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If
                Return False
            End If

            'Allocate enough bytes.
            If nIndices > InstanceBufferThreshold Then
                SharedGeometryArrays.SetInstanceVerticesSize(CInt(2L * nIndices * vertexSizeFactor))
                SharedGeometryArrays.SetInstanceNormalsSize(CInt(nIndices * 3L))
                SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(nIndices))
                SharedGeometryArrays.SetInstanceIndicesUIntegerSize(CInt(nIndices))
                InstanceBufferThreshold = nIndices
            End If

            ' The flag fixes the vertex stride used below: six doubles per vertex when
            ' bTriangulate is set and three otherwise, which CalculateBoundingBox and the face
            ' renumbering both assume.
            If bTriangulate Then
                IfcEngine.finalizeModelling(datacubeModelID, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), 6 + 12)
            Else
                IfcEngine.finalizeModelling(datacubeModelID, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), 2)
            End If

            Dim entity As Long = 0
            Dim vertexBufferSize As Long = 0
            Dim indexBufferSize As Long = 0
            Dim transformationBufferSize As Long = 0
            Dim nRepresentations As Long = 0
            ' Native pointer filled by GetObjectTypeProperty; each result is copied into a managed
            ' array with CopyLongArray right away, because the next query reassigns it.
            Dim representationPointer As IntPtr = IntPtr.Zero
            Dim representations() As Long

            ' Maps the IFC instance to the kernel entity whose properties lead to the
            ' representation instance.
            IfcEngine.owlGetInstance(datacubeModelID, ifcInstanceID, entity)

            'Get geometry type property mapped within the model.
            GeometryKernel.GetObjectTypeProperty(entity, ObjectTypeProperty, representationPointer, nRepresentations)

            ' Compact mode walks the ObjectTypeProperty chain from the first representation while
            ' it stays in VoidContainerClass and keeps the last link of that class. For a chain A,
            ' B, C where A and B are in that class and C is not, the first pass moves to B, the
            ' second finds C, puts B back and stops, so B is tessellated. nRepresentations keeps
            ' the count from the last query.
            If bCompact Then
                Dim bSearching As Boolean = True
                representations = IfcEngineInterop.CopyLongArray(representationPointer, nRepresentations)
                If GeometryKernel.GetInstanceClass(representations(0)) = VoidContainerClass Then
                    While bSearching
                        Dim previousRepresentation(0) As Long
                        previousRepresentation(0) = representations(0)
                        GeometryKernel.GetObjectTypeProperty(representations(0), ObjectTypeProperty, representationPointer, nRepresentations)
                        representations = IfcEngineInterop.CopyLongArray(representationPointer, nRepresentations)
                        If GeometryKernel.GetInstanceClass(representations(0)) <> VoidContainerClass Then
                            representations(0) = previousRepresentation(0)
                            Exit While
                        End If
                    End While
                End If
            Else
                ' Outside compact mode an entity with no representation gets one more try through
                ' TypeDefinitionProperty, but only when its class is ElementTypeClass.
                representations = IfcEngineInterop.CopyLongArray(representationPointer, nRepresentations)
                If nRepresentations = 0 Then
                    Dim entities(0) As Long
                    entities(0) = entity
                    If GeometryKernel.GetInstanceClass(entities(0)) = ElementTypeClass Then
                        GeometryKernel.GetObjectTypeProperty(entity, TypeDefinitionProperty, representationPointer, nRepresentations)
                        representations = IfcEngineInterop.CopyLongArray(representationPointer, nRepresentations)
                    End If
                End If
            End If

            'There seems to be no graphic representation
            If nRepresentations <> 1 Then
                ' Exactly one representation is required; zero or several release the instance and
                ' report a warning naming the file and table.
                IfcEngineInterop.FreeMemory(datacubeModelID)
                CoreApplication.ReportWarning(String.Format(FeatureFlags.StringLookup.GetString(2262), ifcFileID, pDatacubeTable.Name))
                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If
                Return False
            End If

            ' The kernel reports the buffer sizes of the chosen representation, and the buffers
            ' are resized to them unconditionally, replacing the sizes set above: six doubles per
            ' reported vertex and three integers per unit of reported index size. The kernel then
            ' writes vertices and indices straight into the shared arrays.
            GeometryKernel.CalculateInstance(representations(0), vertexBufferSize, indexBufferSize, transformationBufferSize)
            SharedGeometryArrays.SetInstanceVerticesSize(CInt(vertexBufferSize) * 6)
            SharedGeometryArrays.SetInstanceNormalsSize(CInt(vertexBufferSize) * 6)
            SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(indexBufferSize) * 3)

            GeometryKernel.UpdateInstanceVertexBuffer(representations(0), SharedGeometryArrays.InstanceVertices())
            GeometryKernel.UpdateInstanceIndexBuffer(representations(0), SharedGeometryArrays.InstanceIndicesInteger())

            ' From here nIndices and nVertices hold the representation's counts; the engine's
            ' earlier counts only served the size check and buffer sizing. Convert.ToInt32 throws
            ' OverflowException for counts above Int32.MaxValue.
            nIndices = Convert.ToInt32(indexBufferSize)
            nVertices = Convert.ToInt32(vertexBufferSize)

            Dim nFaceIndices As Integer = 0
            Dim nFaceVertices As Integer = 0

            ' Regroups triangle and face indices by conceptual face. Triangle indices of all faces
            ' are packed back to back in the helper array and then copied over the index buffer;
            ' face indices are packed into InstanceFacesInteger and renumbered to a dense vertex
            ' numbering whose vertex data is copied into InstanceNormals. Triangle indices keep
            ' the original vertex numbering.
            If bExtractFaces Then
                Dim nConceptFaces As Long = 0
                Dim startIndexTriangles As Long = 0
                Dim triangleStart As Integer = 0
                Dim noIndicesTriangles As Long = 0
                Dim startIndexFaces As Long = 0
                Dim faceStart As Integer = 0
                Dim noIndicesFaces As Long = 0
                Dim facesLength As Integer = 0
                Dim indicesLength As Integer = 0
                Dim helperLength As Integer = 0
                Dim newIndex As Integer = 0
                ' helperCount counts triangle indices packed so far across all faces; newIndex
                ' does the same for face indices.
                Dim helperCount As Integer = 0
                Dim totalTriangleIndices As Integer = 0
                Dim startIndexLines As Long = 0
                Dim noIndicesLines As Long = 0

                ' Lengths are cached and refreshed only after a resize, so the growth checks
                ' compare against current sizes without re-reading the arrays for every face.
                facesLength = SharedGeometryArrays.InstanceFacesInteger().Length
                indicesLength = SharedGeometryArrays.InstanceIndicesInteger().Length
                helperLength = SharedGeometryArrays.InstanceIndicesIntegerHelper().Length

                'Draw the geometry by conceptual face
                nConceptFaces = GeometryKernel.GetConceptualFaceCnt(representations(0))

                ' Each face yields start and count pairs for triangles, lines, points, faces and
                ' the conceptual range; only the triangle and face ranges are copied, and the line
                ' range is only reported for diagnostic tables.
                For nFace As Long = 0 To nConceptFaces - 1
                    Dim startIndexPoints As Long = 0
                    Dim noIndicesPoints As Long = 0
                    Dim startIndexConceptual As Long = 0
                    Dim noIndicesConceptual As Long = 0

                    GeometryKernel.GetConceptualFaceEx(representations(0), nFace, startIndexTriangles, noIndicesTriangles, startIndexLines, noIndicesLines, startIndexPoints, noIndicesPoints, startIndexFaces, noIndicesFaces, startIndexConceptual, noIndicesConceptual)

                    ' Tables carrying the Diagnostic identity log each face's line start and count
                    ' as an information message.
                    If pDatacubeTable.Identities.Contains("Diagnostic") Then
                        CoreApplication.ReportInformation(startIndexLines.ToString() & " " & noIndicesLines.ToString())
                    End If

                    Dim counter As Integer = 0

                    ' Running totals over all faces so far drive the growth checks below.
                    nFaceIndices = nFaceIndices + CInt(noIndicesFaces)
                    totalTriangleIndices = totalTriangleIndices + CInt(noIndicesTriangles)

                    ' Each buffer grows to its running total plus 1,000 spare slots once the total
                    ' exceeds its length; a faces buffer of 5,000 whose total reaches 5,200
                    ' becomes 6,200, and the next faces use the spare room without another resize.
                    If facesLength < nFaceIndices Then
                        SharedGeometryArrays.SetInstanceFacesIntegerSize(nFaceIndices + 1000)
                        facesLength = SharedGeometryArrays.InstanceFacesInteger().Length
                    End If

                    If indicesLength < totalTriangleIndices Then
                        SharedGeometryArrays.SetInstanceIndicesIntegerSize(totalTriangleIndices + 1000)
                        indicesLength = SharedGeometryArrays.InstanceIndicesInteger().Length
                    End If

                    ' The helper is compared against the slots already used plus this face's
                    ' triangle count, so with helperCount 12 and 6 new indices it must hold at
                    ' least 18.
                    If helperLength < helperCount + noIndicesTriangles Then
                        SharedGeometryArrays.SetInstanceIndicesIntegerHelperSize(CInt(helperCount + noIndicesTriangles + 1000L))
                        helperLength = SharedGeometryArrays.InstanceIndicesIntegerHelper().Length
                    End If

                    triangleStart = CInt(startIndexTriangles)

                    ' Copies this face's triangle indices into the helper after those of earlier
                    ' faces: with startIndexTriangles 30, six indices and helperCount 12, entries
                    ' 30 to 35 land in helper slots 12 to 17. Writing into the helper rather than
                    ' in place keeps unread ranges of the index buffer intact.
                    While counter < noIndicesTriangles
                        SharedGeometryArrays.InstanceIndicesIntegerHelper()(helperCount) = SharedGeometryArrays.InstanceIndicesInteger()(triangleStart + counter)
                        counter = counter + 1
                        helperCount = helperCount + 1
                    End While

                    faceStart = CInt(startIndexFaces)

                    counter = 0

                    ' newIndex is not reset per face, so InstanceFacesInteger holds the face
                    ' indices of every face back to back.
                    While counter < noIndicesFaces
                        SharedGeometryArrays.InstanceFacesInteger()(newIndex) = SharedGeometryArrays.InstanceIndicesInteger()(faceStart + counter)
                        newIndex = newIndex + 1
                        counter = counter + 1
                    End While
                Next

                ' The packed triangle indices overwrite the start of the index buffer only after
                ' all faces have been read from it, since ranges of later faces could otherwise be
                ' overwritten before being copied.
                For k As Integer = 0 To helperCount - 1
                    SharedGeometryArrays.InstanceIndicesInteger()(k) = CInt(SharedGeometryArrays.InstanceIndicesIntegerHelper()(k))
                Next

                Dim normalIndex As Integer = 0
                Dim j As Integer = 0
                Dim newVertexIndex As Integer = 0
                ' Vertex stride in doubles, matching the finalizeModelling setting.
                Dim increment As Integer = 3
                If bTriangulate Then
                    increment = 6
                End If
                ' Maps each original vertex number already seen in the face list to its new dense
                ' number, so a repeated vertex reuses its slot instead of being copied again.
                Dim hit As New Dictionary(Of Integer, Integer)
                While j < newIndex
                    Dim oldfaceindex As Integer = SharedGeometryArrays.InstanceFacesInteger()(j)
                    Dim newfaceindex As Integer = 0
                    Dim vertexOffset As Integer = SharedGeometryArrays.InstanceFacesInteger()(j) * increment
                    ' Negative entries stay in place and are not renumbered. For face indices 7,
                    ' 9, -1, 7 the result is 0, 1, -1, 0, and only the data of vertices 7 and 9 is
                    ' copied, into InstanceNormals at offset 0 and one stride further.
                    If oldfaceindex >= 0 Then
                        If hit.TryGetValue(oldfaceindex, newfaceindex) Then
                            SharedGeometryArrays.InstanceFacesInteger()(j) = newfaceindex
                            j = j + 1
                        Else
                            ' Copies the three, or with bTriangulate six, doubles of the original
                            ' vertex into the next slot of InstanceNormals before recording its
                            ' new number.
                            SharedGeometryArrays.InstanceNormals()(normalIndex) = SharedGeometryArrays.InstanceVertices()(vertexOffset)
                            SharedGeometryArrays.InstanceNormals()(normalIndex + 1) = SharedGeometryArrays.InstanceVertices()(vertexOffset + 1)
                            SharedGeometryArrays.InstanceNormals()(normalIndex + 2) = SharedGeometryArrays.InstanceVertices()(vertexOffset + 2)
                            If bTriangulate Then
                                SharedGeometryArrays.InstanceNormals()(normalIndex + 3) = SharedGeometryArrays.InstanceVertices()(vertexOffset + 3)
                                SharedGeometryArrays.InstanceNormals()(normalIndex + 4) = SharedGeometryArrays.InstanceVertices()(vertexOffset + 4)
                                SharedGeometryArrays.InstanceNormals()(normalIndex + 5) = SharedGeometryArrays.InstanceVertices()(vertexOffset + 5)
                            End If
                            hit.Add(oldfaceindex, newVertexIndex)
                            SharedGeometryArrays.InstanceFacesInteger()(j) = newVertexIndex
                            j = j + 1
                            newVertexIndex = newVertexIndex + 1
                            normalIndex = normalIndex + increment
                        End If
                    Else
                        j = j + 1
                    End If
                End While
                ' nFaceVertices counts distinct non-negative face vertices, nIndices becomes the
                ' number of packed triangle indices and nFaceIndices the length of the face list
                ' including negative entries.
                nFaceVertices = newVertexIndex

                nIndices = helperCount
                nFaceIndices = newIndex
            End If

            Dim boundingBoxHash As Long = 0
            ' Fails when any axis spans more than the extent limit; the instance is released and a
            ' warning reported. On success boundingBox and boundingBoxHash come from rounded
            ' coordinates, so shapes differing only below the rounding precision share a key.
            If Not CalculateBoundingBox(datamodel, SharedGeometryArrays.InstanceVertices(), nVertices, boundingBox, boundingBoxHash, bTriangulate, UnitScaleCode) Then
                IfcEngineInterop.FreeMemory(datacubeModelID)
                CoreApplication.ReportWarning(FeatureFlags.StringLookup.GetString(2412))
                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If
                Return False
            End If

            ' Key for the geometry cache, combining the rounded box, the vertex count and the
            ' hash.
            Dim boundingBoxInstance As New ArrayKeys.ArrayKey(boundingBox, nVertices, boundingBoxHash)

            'Try if the geometry is already extracted and so can be instanced
            If TryGetExistingGeometry(bitField, boundingBoxHash, boundingBoxInstance, actorTypeMeshGeometries, visualItemLookup) Then
                actor3D = datamodel.ReferenceGeometry.Actors.Add(visualItemLookup)
                actor3D.SetTransformationMatrix(transformMatrix.Get())

                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If

                IfcEngineInterop.FreeMemory(datacubeModelID)
                Return True
            End If

            ' Triangle count from the index count, for example 9 indices give 3; CInt rounds the
            ' division result to the nearest integer.
            Dim nTriangles As Integer = CInt(nIndices / 3.0)

            Dim decimatorReductionRatio As Double = 0
            Dim nPolygonCrunchVertices As Integer

            'Use the PolygonCruncher
            If bExtractTrimmedLoops AndAlso GetDecimatorReductionRatio(nTriangles, ifcInstanceID, bUnicode, datamodel, decimatorReductionRatio) Then
                Dim optimizationSuccessfull As Boolean = True
                nPolygonCrunchVertices = CInt(nVertices)
                ' nTriangles is checked after optimization; a zero count or a False result counts
                ' as failure and leads to the retry below.
                If polygonCruncher.OptimizeGeometry(SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceVertices(), nTriangles, nPolygonCrunchVertices, CInt(nReservedIndices), decimatorReductionRatio, bTriangulate, errorStatus) Then
                    Dim geometryBoundingBox As New AxisAlignedBoundingBox(boundingBox(0), boundingBox(1), boundingBox(2), boundingBox(3), boundingBox(4), boundingBox(5))

                    If nTriangles > 0 Then
                        If bVoids Then
                            ' With bVoids the optimized geometry is added to the caller's actor3D
                            ' under the name Mpx instead of creating an actor; the other branches
                            ' create one, passing face and InstanceNormals data when bExtractFaces
                            ' is set.
                            actor3D.AddNamedGeometry("Mpx", SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(nVertices), CInt(nIndices \ 3), bTriangulate)
                        ElseIf bExtractFaces Then
                            actor3D = datamodel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceFacesInteger(), SharedGeometryArrays.InstanceNormals(), nPolygonCrunchVertices, nTriangles, nFaceIndices, nFaceVertices, bTriangulate, geometryBoundingBox, boundingBoxHash)
                        Else
                            actor3D = datamodel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), nPolygonCrunchVertices, nTriangles, bTriangulate, geometryBoundingBox, boundingBoxHash)
                        End If
                    Else
                        optimizationSuccessfull = False
                    End If
                Else
                    optimizationSuccessfull = False
                End If

                If Not optimizationSuccessfull Then
                    'Optimization failed, add the original geometry
                    If bVoids Then
                        RestoreVoids(ifcInstanceID, relVoidsElements)
                    End If
                    ' The retry passes False for bExtractTrimmedLoops, so the second pass takes
                    ' the plain branch and cannot recurse again; it re-runs every step from the
                    ' start, including DetachVoids, which is why voids are restored first.
                    Return AddReferenceGeometry(ifcInstanceID, pDatacubeTable, bitField, actor3D, datamodel, datacubeModelID, bTriangulate, vertexSizeFactor, bUnicode, actorTypeMeshGeometries, mappedItemIndex, False, polygonCruncher, bVoids, translX, translY, translZ, bExtractFaces, ifcFileID, bCompact, circleSegmentCount)
                End If
            Else   'No PolygonCruncher
                ' Without optimization the geometry is added as produced, with the triangle count
                ' taken from the index count by integer division.
                Dim geometryBoundingBox As New AxisAlignedBoundingBox(boundingBox(0), boundingBox(1), boundingBox(2), boundingBox(3), boundingBox(4), boundingBox(5))

                If bVoids Then
                    ' As on the optimized path, bVoids attaches the geometry to the caller's
                    ' actor3D, here under the name Mmz.
                    actor3D.AddNamedGeometry("Mmz", SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(nVertices), CInt(nIndices \ 3), bTriangulate)
                ElseIf bExtractFaces Then
                    actor3D = datamodel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceFacesInteger(), SharedGeometryArrays.InstanceNormals(), CInt(nVertices), CInt(nIndices \ 3), nFaceIndices, nFaceVertices, bTriangulate, geometryBoundingBox, boundingBoxHash)
                Else
                    actor3D = datamodel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(nVertices), CInt(nIndices \ 3), bTriangulate, geometryBoundingBox, boundingBoxHash)
                End If
            End If

            ' Releases the engine memory for this instance once the shared buffers have been
            ' handed to the actor.
            IfcEngineInterop.FreeMemory(datacubeModelID)

            If actor3D IsNot Nothing Then
                actor3D.SetTransformationMatrix(transformMatrix.Get())

                ' Registers the new geometry in the bucket TryGetExistingGeometry reads, the
                ' absolute hash modulo 255, so a later identical shape is found; a hash of -1000
                ' lands in bucket 235. Dictionary.Add throws ArgumentException if the key is
                ' already present.
                Dim voidableActorKey As Integer = CInt(Math.Abs(boundingBoxHash) Mod 255L)
                actorTypeMeshGeometries(voidableActorKey)(bitField).Add(boundingBoxInstance, actor3D.GeometryItemkey)
                If geometryMapping Then
                    ' Also indexes the geometry by its mapped-item record collection, so another
                    ' instance with an equal collection can reuse it without tessellation.
                    mappedItemIndex.Add(geometryMappingKey, actor3D.GeometryItemkey)
                End If

                If bVoids Then
                    RestoreVoids(ifcInstanceID, relVoidsElements)
                End If

                Return True
            End If

            ' No actor was produced, so nothing is registered.
            If bVoids Then
                RestoreVoids(ifcInstanceID, relVoidsElements)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tables carrying the Deflection or Subsynthetic identity use the caller's segment count;
        ''' every other table uses 36 segments per circle.
        ''' </summary>
        Private Shared Sub SetCircleSegments(ByVal pDatacubeTable As Table, ByVal segments As Integer)
            If pDatacubeTable.Identities.Contains("Deflection") OrElse pDatacubeTable.Identities.Contains("Subsynthetic") Then
                IfcEngine.circleSegments(segments, 5)
            Else
                IfcEngine.circleSegments(36, 5)
            End If
        End Sub

        ''' <summary>
        ''' Reads an aggregate attribute of the instance and walks its members by position from 0 to
        ''' the member count minus one: each member is recorded in relVoidsElements and has an
        ''' instance attribute set to 0, then a new aggregate is created on the instance.
        ''' RestoreVoids later writes the instance back into the VoidsElements attribute of each
        ''' recorded member.
        ''' </summary>
        Private Shared Sub DetachVoids(ByVal ifcInstanceID As Long, ByVal relVoidsElements As IList(Of Long))
            Dim aggr As Long = 0
            Dim i As Long
            Dim cnt As Long = 0
            Dim newAggr As Long
            Dim relVoid As Long
            i = 0

            If IfcEngine.sdaiGetAttrBN(ifcInstanceID, FeatureFlags.StringLookup.GetString(2650), sdaiAGGR, aggr) <> 0 Then
                cnt = IfcEngine.sdaiGetMemberCount(aggr)
                While i < cnt
                    relVoid = 0
                    IfcEngine.engiGetAggrElement(aggr, i, sdaiINSTANCE, relVoid)
                    relVoidsElements.Add(relVoid)
                    IfcEngine.sdaiPutAttrBN(relVoid, FeatureFlags.StringLookup.GetString(2676), sdaiINSTANCE, 0)
                    i += 1
                End While
                newAggr = IfcEngine.sdaiCreateAggrBN(ifcInstanceID, FeatureFlags.StringLookup.GetString(2726))
            End If

            If IfcEngine.sdaiGetAttrBN(ifcInstanceID, FeatureFlags.StringLookup.GetString(2752), sdaiAGGR, aggr) <> 0 Then
            End If
        End Sub

        ''' <summary>
        ''' Builds the world matrix of a placement recursively: the local matrix from its relative
        ''' placement is multiplied on the left by the matrix of the parent placement reached
        ''' through Mx, until a placement without Mx ends the chain. A placement with no relative
        ''' placement yields the identity at once, and its parent is not read.
        ''' </summary>
        Private Shared Function GetPlacementMatrix(ByVal placementID As Long) As Matrix4
            Dim coordinatesAggr As Long = 0
            Dim refDirectionAggr As Long = 0
            Dim axisAggr As Long = 0
            Dim index As Integer = 0
            Dim relativePlacement As Long = 0
            Dim parentPlacement As Long = 0
            Dim location As Long = 0
            Dim matrix As Matrix4
            Dim origin() As Double
            Dim axisDirection() As Double
            Dim refDirectionValues() As Double
            Dim xAxis As Vector3, yAxis As Vector3, zAxis As Vector3

            If IfcEngine.sdaiGetAttrBN(placementID, FeatureFlags.StringLookup.GetString(2778), sdaiINSTANCE, relativePlacement) = 0 Then
                Return New Matrix4(1.0, 0.0, 0.0, 0.0,
                                   0.0, 1.0, 0.0, 0.0,
                                   0.0, 0.0, 1.0, 0.0,
                                   0.0, 0.0, 0.0, 1.0)
            End If

            ' Defaults used when an attribute or component is missing: origin at zero, axis along
            ' +Z and reference direction along +X. At most three components are read from each
            ' aggregate, so extra ones are ignored and a two-component point keeps Z at 0.
            location = 0
            origin = New Double() {0.0, 0.0, 0.0}
            axisDirection = New Double() {0.0, 0.0, 1.0}
            refDirectionValues = New Double() {1.0, 0.0, 0.0}

            If IfcEngine.sdaiGetAttrBN(relativePlacement, "Location", sdaiINSTANCE, location) <> 0 Then
                If IfcEngine.sdaiGetAttrBN(location, "Coordinates", sdaiAGGR, coordinatesAggr) <> 0 Then
                    Dim nCoordinates As Long = 0
                    nCoordinates = IfcEngine.sdaiGetMemberCount(coordinatesAggr)
                    index = 0
                    While index < nCoordinates AndAlso index < origin.Length
                        Dim coordinate As Double = 0.0
                        IfcEngine.engiGetAggrElement(coordinatesAggr, index, sdaiREAL, coordinate)
                        origin(index) = coordinate
                        index += 1
                    End While
                End If
            End If

            ' The Z axis comes from the Ratios of the Direction attribute and the X axis from the
            ' reference direction read next; either keeps its default if the attribute or its
            ' aggregate is missing.
            Dim axis As Long = 0
            If IfcEngine.sdaiGetAttrBN(relativePlacement, "Direction", sdaiINSTANCE, axis) <> 0 Then
                If IfcEngine.sdaiGetAttrBN(axis, "Ratios", sdaiAGGR, axisAggr) <> 0 Then
                    Dim nRatios As Long = 0
                    nRatios = IfcEngine.sdaiGetMemberCount(axisAggr)
                    index = 0
                    While index < nRatios AndAlso index < axisDirection.Length
                        Dim ratio As Double = 0.0
                        IfcEngine.engiGetAggrElement(axisAggr, index, sdaiREAL, ratio)
                        axisDirection(index) = ratio
                        index += 1
                    End While
                End If
            End If

            Dim refDirection As Long = 0
            If IfcEngine.sdaiGetAttrBN(relativePlacement, FeatureFlags.StringLookup.GetString(2908), sdaiINSTANCE, refDirection) <> 0 Then
                If IfcEngine.sdaiGetAttrBN(refDirection, FeatureFlags.StringLookup.GetString(2936), sdaiAGGR, refDirectionAggr) <> 0 Then
                    Dim nRatios As Long = 0
                    nRatios = IfcEngine.sdaiGetMemberCount(refDirectionAggr)
                    index = 0
                    While index < nRatios AndAlso index < refDirectionValues.Length
                        Dim ratio As Double = 0.0
                        IfcEngine.engiGetAggrElement(refDirectionAggr, index, sdaiREAL, ratio)
                        refDirectionValues(index) = ratio
                        index += 1
                    End While
                End If
            End If

            ' Rows are the X, Y and Z axes with the origin in the last row. Y is Z cross X; with
            ' the defaults, (0,0,1) × (1,0,0) gives (0,1,0). The direction vectors are used as
            ' read, without normalizing or re-orthogonalizing X against Z.
            xAxis = New Vector3(refDirectionValues(0), refDirectionValues(1), refDirectionValues(2))
            zAxis = New Vector3(axisDirection(0), axisDirection(1), axisDirection(2))
            yAxis = zAxis.Cross(xAxis)
            matrix = New Matrix4(xAxis.mX, xAxis.mY, xAxis.mZ, 0.0,
                                 yAxis.mX, yAxis.mY, yAxis.mZ, 0.0,
                                 zAxis.mX, zAxis.mY, zAxis.mZ, 0.0,
                                 origin(0), origin(1), origin(2), 1.0)

            ' The parent is reached through the Mx attribute of the placement itself, not of its
            ' relative placement.
            If IfcEngine.sdaiGetAttrBN(placementID, "Mx", sdaiINSTANCE, parentPlacement) = 0 Then
                Return matrix
            End If

            ' Parent matrix times local matrix; a chain of n placements makes n nested calls.
            Return GetPlacementMatrix(parentPlacement) * matrix
        End Function

        ''' <summary>
        ''' Builds a record collection describing the product's Body or ground-projection items, so
        ''' products with equal items can share one actor; returns True only when the collection
        ''' ends up non-empty. hasRepresentation is False only when the product has no
        ''' Representation attribute. Mapped items become SampleRecords holding the mapped
        ''' representation's line plus the target's scales, axes and origin and the source's mapping
        ''' origin; other items become BaseKeys holding their own line.
        ''' </summary>
        Private Shared Function ReadMappedItems(ByVal ifcModelID As Long, ByVal ifcInstanceID As Long, ByRef geometryMappingKey As ItemKeyTable.RecordCollection, ByVal bUnicode As Boolean, ByRef hasRepresentation As Boolean) As Boolean
            Dim representationIndex As Long = 0
            Dim itemIndex As Long = 0
            Dim nItems As Long = 0
            Dim nRepresentations As Long = 0
            Dim classInfo As Long = 0
            Dim className As String = String.Empty
            Dim representationIdentifier As String = String.Empty
            Dim productShape As Long = 0
            Dim representations As Long = 0
            Dim representation As Long = 0
            Dim items As Long = 0
            Dim item As Long = 0
            Dim mappingTarget As Long = 0
            Dim mappingSource As Long = 0
            Dim mappedRepresentation As Long = 0
            Dim mappingOrigin As Long = 0
            Dim scaleX As Double = 0.0, scaleY As Double = 0.0, scaleZ As Double = 0.0
            Dim mapOrigin() As Double = Nothing, mapAxis() As Double = Nothing, mapRefDirection() As Double = Nothing
            Dim targetOrigin() As Double = Nothing, targetAxis1() As Double = Nothing, targetAxis2() As Double = Nothing, targetAxis3() As Double = Nothing

            hasRepresentation = True
            If IfcEngine.sdaiGetAttrBN(ifcInstanceID, "Representation", sdaiINSTANCE, productShape) = 0 Then
                hasRepresentation = False
            Else
                ' Products with a non-empty IsDefinedBy aggregate get no key, so the caller
                ' tessellates them instead of sharing geometry by items.
                If HasDefinitions(ifcInstanceID) Then
                    Return False
                End If

                If IfcEngine.sdaiGetAttrBN(productShape, FeatureFlags.StringLookup.GetString(3034), sdaiAGGR, representations) <> 0 Then
                    nRepresentations = 0
                    nRepresentations = IfcEngine.sdaiGetMemberCount(representations)
                    representationIndex = 0
                    While representationIndex < nRepresentations
                        representation = 0
                        IfcEngine.engiGetAggrElement(representations, representationIndex, sdaiINSTANCE, representation)
                        If representation <> 0 Then
                            representationIdentifier = IfcEngineInterop.GetNamedAttribute(representation, "RepresentationIdentifier", bUnicode)
                            ' OrElse evaluates IsGroundProjection only when the identifier is not
                            ' Body, and on a match that call also switches the engine filter to
                            ' (1, 1).
                            If (Not String.IsNullOrEmpty(representationIdentifier) AndAlso representationIdentifier.Equals("Body", StringComparison.OrdinalIgnoreCase)) OrElse IsGroundProjection(ifcModelID, representation, bUnicode) Then
                                If IfcEngine.sdaiGetAttrBN(representation, FeatureFlags.StringLookup.GetString(3132), sdaiAGGR, items) <> 0 Then
                                    nItems = 0
                                    nItems = IfcEngine.sdaiGetMemberCount(items)
                                    ' A fresh collection is created for each qualifying
                                    ' representation with an items aggregate, so the key describes
                                    ' the last such representation of the product.
                                    geometryMappingKey = New ItemKeyTable.RecordCollection()
                                    itemIndex = 0
                                    While itemIndex < nItems
                                        item = 0
                                        IfcEngine.engiGetAggrElement(items, itemIndex, sdaiINSTANCE, item)
                                        If item <> 0 Then
                                            classInfo = 0
                                            className = String.Empty
                                            classInfo = IfcEngine.engiGetInstanceClassInfo(item)
                                            className = IfcEngineInterop.PointerToAnsiString(classInfo)
                                            If className.Equals(FeatureFlags.StringLookup.GetString(3146), StringComparison.OrdinalIgnoreCase) Then
                                                ' Every mapped item starts from zero scales and new
                                                ' zeroed arrays, so a record never carries values
                                                ' left from a previous item; a target without an
                                                ' origin keeps (0, 0, 0).
                                                scaleX = 0.0
                                                scaleY = 0.0
                                                scaleZ = 0.0
                                                mapOrigin = New Double(2) {}
                                                mapAxis = New Double(2) {}
                                                mapRefDirection = New Double(2) {}
                                                targetAxis1 = New Double(2) {}
                                                targetAxis2 = New Double(2) {}
                                                targetAxis3 = New Double(2) {}
                                                targetOrigin = New Double(2) {}

                                                mappingTarget = 0
                                                ' A mapped item without a target, with an
                                                ' unrecognized target class, or whose source lacks a
                                                ' mapped representation aborts with a warning and
                                                ' False; the caller then tessellates the product
                                                ' normally.
                                                If IfcEngine.sdaiGetAttrBN(item, FeatureFlags.StringLookup.GetString(3176), sdaiINSTANCE, mappingTarget) = 0 Then
                                                    CoreApplication.ReportWarning(FeatureFlags.StringLookup.GetString(3874))
                                                    Return False
                                                End If

                                                classInfo = IfcEngine.engiGetInstanceClassInfo(mappingTarget)
                                                className = IfcEngineInterop.PointerToAnsiString(classInfo)
                                                ' The first target variant reads three scales and up
                                                ' to three axes; the uniform variant below reads
                                                ' only scaleX and two axes, leaving scaleY and
                                                ' scaleZ at 0 and targetAxis3 at zeros. Scale reads
                                                ' are unchecked, so an absent scale stays 0.
                                                If className.Equals(FeatureFlags.StringLookup.GetString(3206), StringComparison.OrdinalIgnoreCase) Then
                                                    IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3302), sdaiREAL, scaleX)
                                                    IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3316), sdaiREAL, scaleY)
                                                    IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3332), sdaiREAL, scaleZ)

                                                    Dim localOrigin As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3348), sdaiINSTANCE, localOrigin) <> 0 Then
                                                        targetOrigin = IfcEngineInterop.GetDoubleAggregate(localOrigin, FeatureFlags.StringLookup.GetString(3374))
                                                    End If
                                                    Dim axis1 As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3400), sdaiINSTANCE, axis1) <> 0 Then
                                                        targetAxis1 = IfcEngineInterop.GetDoubleAggregate(axis1, FeatureFlags.StringLookup.GetString(3414))
                                                    End If
                                                    Dim axis2 As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3448), sdaiINSTANCE, axis2) <> 0 Then
                                                        targetAxis2 = IfcEngineInterop.GetDoubleAggregate(axis2, FeatureFlags.StringLookup.GetString(3462))
                                                    End If
                                                    Dim axis3 As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3496), sdaiINSTANCE, axis3) <> 0 Then
                                                        targetAxis3 = IfcEngineInterop.GetDoubleAggregate(axis3, FeatureFlags.StringLookup.GetString(3510))
                                                    End If
                                                ElseIf className.Equals(FeatureFlags.StringLookup.GetString(3544), StringComparison.OrdinalIgnoreCase) Then
                                                    IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3620), sdaiREAL, scaleX)

                                                    Dim uniformOrigin As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3634), sdaiINSTANCE, uniformOrigin) <> 0 Then
                                                        targetOrigin = IfcEngineInterop.GetDoubleAggregate(uniformOrigin, FeatureFlags.StringLookup.GetString(3660))
                                                    End If
                                                    Dim uniformAxis1 As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3686), sdaiINSTANCE, uniformAxis1) <> 0 Then
                                                        targetAxis1 = IfcEngineInterop.GetDoubleAggregate(uniformAxis1, FeatureFlags.StringLookup.GetString(3700))
                                                    End If
                                                    Dim uniformAxis2 As Long = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingTarget, FeatureFlags.StringLookup.GetString(3734), sdaiINSTANCE, uniformAxis2) <> 0 Then
                                                        targetAxis2 = IfcEngineInterop.GetDoubleAggregate(uniformAxis2, FeatureFlags.StringLookup.GetString(3748))
                                                    End If
                                                Else
                                                    CoreApplication.ReportWarning(FeatureFlags.StringLookup.GetString(3782))
                                                    Return False
                                                End If

                                                mappingSource = 0
                                                If IfcEngine.sdaiGetAttrBN(item, FeatureFlags.StringLookup.GetString(3966), sdaiINSTANCE, mappingSource) <> 0 Then
                                                    mappedRepresentation = 0
                                                    If IfcEngine.sdaiGetAttrBN(mappingSource, FeatureFlags.StringLookup.GetString(3996), sdaiINSTANCE, mappedRepresentation) = 0 Then
                                                        CoreApplication.ReportWarning(FeatureFlags.StringLookup.GetString(4040))
                                                        Return False
                                                    End If

                                                    mappingOrigin = 0
                                                    ' A missing mapping origin, or any missing part of
                                                    ' it, keeps the zeroed triple set for this item.
                                                    If IfcEngine.sdaiGetAttrBN(mappingSource, "MappingOrigin", sdaiINSTANCE, mappingOrigin) <> 0 Then
                                                        Dim originLocation As Long = 0
                                                        If IfcEngine.sdaiGetAttrBN(mappingOrigin, "Location", sdaiINSTANCE, originLocation) <> 0 Then
                                                            mapOrigin = IfcEngineInterop.GetDoubleAggregate(originLocation, "Coordinates")
                                                        End If
                                                        Dim originAxis As Long = 0
                                                        If IfcEngine.sdaiGetAttrBN(mappingOrigin, FeatureFlags.StringLookup.GetString(4222), sdaiINSTANCE, originAxis) <> 0 Then
                                                            mapAxis = IfcEngineInterop.GetDoubleAggregate(originAxis, FeatureFlags.StringLookup.GetString(4234))
                                                        End If
                                                        Dim originRefDirection As Long = 0
                                                        If IfcEngine.sdaiGetAttrBN(mappingOrigin, "RefDirection", sdaiINSTANCE, originRefDirection) <> 0 Then
                                                            mapRefDirection = IfcEngineInterop.GetDoubleAggregate(originRefDirection, "Coordinates")
                                                        End If
                                                    End If
                                                End If

                                                ' Keys the mapped item by the mapped
                                                ' representation's P21 line together with every
                                                ' transform parameter read above.
                                                Dim mappedRecord As New ItemDataTable.SampleRecord(IfcEngine.internalGetP21Line(mappedRepresentation), scaleX, scaleY, scaleZ, mapOrigin, mapAxis, mapRefDirection, targetOrigin, targetAxis1, targetAxis2, targetAxis3)
                                                geometryMappingKey.Add(mappedRecord)
                                            Else
                                                ' Any other item is keyed by its own P21 line alone.
                                                Dim itemRecord As New ItemRecordTable.BaseKey(IfcEngine.internalGetP21Line(item))
                                                geometryMappingKey.Add(itemRecord)
                                            End If
                                        End If
                                        itemIndex += 1
                                    End While
                                End If
                            End If
                        End If
                        representationIndex += 1
                    End While
                End If
            End If

            ' No collection built, or an empty one, means no key.
            If geometryMappingKey Is Nothing OrElse Not geometryMappingKey.HasItems() Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Only sets hasRepresentation from the RepresentationMap attribute; geometryMappingKey is
        ''' left unchanged and the result is always False.
        ''' </summary>
        Private Shared Function CheckMappedRepresentation(ByVal ifcInstanceID As Long, ByRef geometryMappingKey As ItemKeyTable.RecordCollection, ByVal bUnicode As Boolean, ByRef hasRepresentation As Boolean) As Boolean
            Dim mappingTargets As Long = 0
            If IfcEngine.sdaiGetAttrBN(ifcInstanceID, "RepresentationMap", sdaiINSTANCE, mappingTargets) = 0 Then
                hasRepresentation = False
            Else
                hasRepresentation = True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes the instance back into the VoidsElements attribute of every element DetachVoids
        ''' recorded; an empty list writes nothing.
        ''' </summary>
        Private Shared Sub RestoreVoids(ByVal ifcInstanceID As Long, ByVal relVoidsElements As IList(Of Long))
            For Each v As Long In relVoidsElements
                IfcEngine.sdaiPutAttrBN(v, "VoidsElements", sdaiINSTANCE, ifcInstanceID)
            Next
        End Sub

        ''' <summary>
        ''' Scans the vertex buffer with the finalizeModelling stride, rounding each coordinate to
        ''' tmpModelUnit decimals before taking min, max and hash; the buffer itself is not changed.
        ''' Returns False when IsWithinModelExtent rejects the box, leaving boundingBox untouched.
        ''' With zero vertices the loop never runs, the box is all zeros and the hash keeps the
        ''' value passed in.
        ''' </summary>
        Private Shared Function CalculateBoundingBox(ByVal datacubeModel As Model, ByRef vertices() As Double, ByVal nVerticesCount As Long, ByRef boundingBox() As Double,
            ByRef boundingBoxHashcode As Long, ByVal bTriangulate As Boolean, ByVal tmpModelUnit As Integer) As Boolean
            Dim minX As Double, minY As Double, minZ As Double
            Dim maxX As Double, maxY As Double, maxZ As Double
            Dim tmpDoubleX As Double, tmpDoubleY As Double, tmpDoubleZ As Double
            Dim j As Integer = 0
            Dim modifynVerticesCount As Long = 0

            ' Number of doubles to scan: three per vertex, or six when triangulated, of which only
            ' the first three of each vertex are read here.
            If bTriangulate Then
                modifynVerticesCount = nVerticesCount * 6
            Else
                modifynVerticesCount = nVerticesCount * 3
            End If

            While j < modifynVerticesCount
                ' Math.Round rounds midpoints to even: 2.5 with 0 decimals gives 2, while 3.5
                ' gives 4.
                tmpDoubleX = Math.Round(vertices(j), tmpModelUnit)
                tmpDoubleY = Math.Round(vertices(j + 1), tmpModelUnit)
                tmpDoubleZ = Math.Round(vertices(j + 2), tmpModelUnit)

                If j = 0 Then
                    'Take the first vertex as bounds
                    minX = tmpDoubleX
                    minY = tmpDoubleY
                    minZ = tmpDoubleZ
                    maxX = tmpDoubleX
                    maxY = tmpDoubleY
                    maxZ = tmpDoubleZ
                    ' The hash starts as the XOR of the first vertex's coordinate hashes; each
                    ' later vertex's X hash is added and its Y and Z hashes XORed in, so the same
                    ' vertices in another order usually give a different hash.
                    boundingBoxHashcode = tmpDoubleX.GetHashCode() Xor tmpDoubleY.GetHashCode() Xor tmpDoubleZ.GetHashCode()
                Else
                    If minX > tmpDoubleX Then
                        minX = tmpDoubleX
                    End If
                    If minY > tmpDoubleY Then
                        minY = tmpDoubleY
                    End If
                    If minZ > tmpDoubleZ Then
                        minZ = tmpDoubleZ
                    End If
                    If maxX < tmpDoubleX Then
                        maxX = tmpDoubleX
                    End If
                    If maxY < tmpDoubleY Then
                        maxY = tmpDoubleY
                    End If
                    If maxZ < tmpDoubleZ Then
                        maxZ = tmpDoubleZ
                    End If
                    boundingBoxHashcode = (boundingBoxHashcode + tmpDoubleX.GetHashCode()) Xor tmpDoubleY.GetHashCode() Xor tmpDoubleZ.GetHashCode()
                End If

                If bTriangulate Then
                    j = j + 6
                Else
                    j = j + 3
                End If
            End While

            If Not IsWithinModelExtent(datacubeModel, minX, maxX, minY, maxY, minZ, maxZ) Then
                Return False
            End If

            boundingBox(0) = minX
            boundingBox(1) = minY
            boundingBox(2) = minZ
            boundingBox(3) = maxX
            boundingBox(4) = maxY
            boundingBox(5) = maxZ
            Return True
        End Function

        ''' <summary>
        ''' Picks the bucket by the absolute hash modulo 255, then the dictionary for actorBitfield
        ''' inside it; the indexers throw if the bucket or the bitField entry is missing, so the
        ''' caller must prepare both. Matching then relies on ArrayKey equality.
        ''' </summary>
        Private Shared Function TryGetExistingGeometry(ByVal actorBitfield As Long, ByVal geometryHash As Long, ByVal geometryBoundingBox As ArrayKeys.ArrayKey, ByVal actorTypeMeshGeometries As Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))(), ByRef meshGeometry As ReferenceGeometryItemKey) As Boolean
            Dim voidableActorKey As Integer
            Dim geometryCoverage As Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey)

            voidableActorKey = CInt(Math.Abs(geometryHash) Mod 255L)
            geometryCoverage = actorTypeMeshGeometries(voidableActorKey)(actorBitfield)
            If Not geometryCoverage.TryGetValue(geometryBoundingBox, meshGeometry) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Maps the triangle count to a decimation ratio: above 400,000 gives 0.15, above 200,000
        ''' 0.2, above 50,000 0.3, above 6,000 0.5, above 2,000 0.7, otherwise 0. For example 10,000
        ''' triangles give 0.5 and exactly 2,000 give 0. Every branch returns True.
        ''' </summary>
        Private Shared Function GetDecimatorReductionRatio(ByVal nfaces As Integer, ByVal ifcId As Long, ByVal bUnicode As Boolean, ByVal pDatacubeModel As Model, ByRef decimatorReductionRatio As Double) As Boolean
            If nfaces > 400000 Then
                decimatorReductionRatio = 0.15
                Return True
            End If
            If nfaces > 200000 Then
                decimatorReductionRatio = 0.2
                Return True
            End If
            If nfaces > 50000 Then
                decimatorReductionRatio = 0.3
                Return True
            End If
            If nfaces > 6000 Then
                decimatorReductionRatio = 0.5
                Return True
            End If
            If nfaces > 2000 Then
                decimatorReductionRatio = 0.7
                Return True
            End If
            decimatorReductionRatio = 0.0
            Return True
        End Function

        ''' <summary>
        ''' Matches a representation whose Vertical attribute equals Ground, ignoring case; on a
        ''' match it sets the engine filter to (1, 1), which stays until AddReferenceGeometry resets
        ''' it to (0, 0) for the next instance.
        ''' </summary>
        Private Shared Function IsGroundProjection(ByVal ifcModelID As Long, ByVal representation As Long, ByVal bUnicode As Boolean) As Boolean
            'Vertical projection of geometry is on ground!
            Dim pType As String = String.Empty
            pType = IfcEngineInterop.GetNamedAttribute(representation, "Vertical", bUnicode)
            If String.IsNullOrEmpty(pType) Then
                Return False
            End If
            If Not pType.Equals("Ground", StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
            'Vertical projection is shown in ground level --> relevant geometry
            IfcEngine.setFilter(ifcModelID, 1, 1)
            Return True
        End Function

        ''' <summary>
        ''' True only when the IsDefinedBy aggregate exists and has at least one member.
        ''' </summary>
        Private Shared Function HasDefinitions(ByVal ifcInstanceID As Long) As Boolean
            Dim pAggregate As Long = 0
            Dim nAggregates As Long = 0

            If IfcEngine.sdaiGetAttrBN(ifcInstanceID, "IsDefinedBy", sdaiAGGR, pAggregate) = 0 Then
                Return False
            End If
            nAggregates = IfcEngine.sdaiGetMemberCount(pAggregate)
            If nAggregates > 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Converts each axis's min and max to millimetres and rejects the box if any span exceeds
        ''' 10,000,000 mm. For a metre model spanning -6,000 to 5,000 on X the span is 11,000,000
        ''' mm, so it fails. Axes are checked only when the unit converts to millimetres; otherwise
        ''' every box passes.
        ''' </summary>
        Private Shared Function IsWithinModelExtent(ByVal datacubeModel As Model, ByVal boundingBoxMin_X As Double, ByVal boundingBoxMax_X As Double, ByVal boundingBoxMin_Y As Double,
            ByVal boundingBoxMax_Y As Double, ByVal boundingBoxMin_Z As Double, ByVal boundingBoxMax_Z As Double) As Boolean
            Dim modelUnit As LengthUnit = Nothing
            Dim minValue As Double = 0.0
            Dim maxValue As Double = 0.0
            Dim isValid As Boolean = True

            'Always return true if the model has no reference geometry.
            If datacubeModel.ReferenceGeometry Is Nothing Then
                Return True
            End If

            modelUnit = datacubeModel.ReferenceGeometry.LengthUnit

            'Compare the extent of each axis in millimeters.
            If CoreApplication.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
                minValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMin_X, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                maxValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMax_X, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                If Math.Abs(minValue - maxValue) > 10000000.0 Then
                    isValid = False
                End If
            End If

            If CoreApplication.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
                minValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMin_Y, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                maxValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMax_Y, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                If Math.Abs(minValue - maxValue) > 10000000.0 Then
                    isValid = False
                End If
            End If

            If CoreApplication.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
                minValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMin_Z, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                maxValue = CoreApplication.UnitUtility.ConvertMeasureValue(boundingBoxMax_Z, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
                If Math.Abs(minValue - maxValue) > 10000000.0 Then
                    isValid = False
                End If
            End If

            Return isValid
        End Function

        ''' <summary>
        ''' Encodes the value as null-terminated UTF-8 and returns the address of a pinned copy. The
        ''' Static variable is reassigned on every call, so each returned address stays valid only
        ''' through the handle GetPinnedAddress keeps, until ConfigureGeometryClasses frees them
        ''' all.
        ''' </summary>
        Friend Shared Function PinStringAddress(ByVal value As String) As Long
            Static buffer(32768) As Byte
            buffer = System.Text.Encoding.UTF8.GetBytes(value & vbNullChar)
            Return GetPinnedAddress(buffer)
        End Function

        ''' <summary>
        ''' The names stay pinned until ConfigureGeometryClasses has made the lookups that read them.
        ''' </summary>
        Private Shared PinnedStrings As New List(Of GCHandle)

        ''' <summary>
        ''' Pins the array so the garbage collector cannot move it while native code holds the
        ''' address, and records the handle in PinnedStrings so it can be freed later; every call
        ''' adds one handle.
        ''' </summary>
        Private Shared Function GetPinnedAddress(ByVal value As Object) As Long
            Dim handle As GCHandle = GCHandle.Alloc(value, GCHandleType.Pinned)
            Dim address As IntPtr = handle.AddrOfPinnedObject()
            Dim result As Long = address.ToInt64()
            PinnedStrings.Add(handle)
            Return result
        End Function
    End Class
End Namespace
