' Builds geometry-kernel instances from an actor's mesh data, using class and property handles
' looked up by name in the given model. The leaf-node overloads take the actor's leaf nodes,
' either gathered from the actor or passed in directly. They create one boundary representation
' per node holding its vertex and face arrays, optionally wrap each one in a bounding box instance
' that carries a transformation matrix, and gather the results into a single collection instance.
' The single-actor overloads do the same for the whole actor's face arrays and choose whether the
' branch transformation is baked into the vertices. A private helper joins two instances under a
' boolean operation instance, and a zero model handle makes each public Try method return False
' before any instance is created.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "Geometry"


        ''' <summary>
        ''' Creates and returns a boolean operation instance for two instances
        ''' </summary>
        ''' <param name="owlModel">The owlModel in which the instance is to be created</param>
        ''' <param name="firstInstance">The first operand of the operation</param>
        ''' <param name="secondInstance">The second operand of the operation</param>
        ''' <param name="operationType">The type of the boolean operation</param>
        ''' <returns>The boolean operation instance created.</returns>
        Private Shared Function CreateBooleanOperationInstance(owlModel As Long, firstInstance As Long, secondInstance As Long, operationType As BooleanOperationType) As Long
            ' The four handles are looked up before the instance is created. The two operands are
            ' then attached as single-element object properties and the operation type as one data
            ' value.
            Dim classBooleanOperation As Long = GeometryKernel.GetClassByName(owlModel, "")
            Dim propFirstObject As Long = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim propSecondObject As Long = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim propType As Long = GeometryKernel.GetPropertyByName(owlModel, "")
            Dim firstObjects(), secondObjects() As Long
            Dim booleanInstance As Long = GeometryKernel.CreateInstance(classBooleanOperation, String.Empty)
            ' Each operand is wrapped in a one-element array because SetObjectTypeProperty takes
            ' an array plus a count, and the count of 1 passed below must match these lengths.
            firstObjects = {firstInstance}
            secondObjects = {secondInstance}
            GeometryKernel.SetObjectTypeProperty(booleanInstance, propFirstObject, firstObjects, 1)
            GeometryKernel.SetObjectTypeProperty(booleanInstance, propSecondObject, secondObjects, 1)
            ' The enum is widened to Long and passed through ToObject, so the kernel receives the
            ' numeric value of operationType.
            GeometryKernel.SetDataTypeProperty(booleanInstance, propType, ToObject(CLng(operationType)), 1)
            Return booleanInstance
        End Function

#Region "Boundary representation"

        ''' <summary>
        ''' Creates and returns a boundary representation instance for a LeafNode and a pretransformation matrix
        ''' </summary>
        ''' <param name="owlModel">The owlModel in which the instance is to be created</param>
        ''' <param name="actor">The actor to be converted into a boundary representation</param>
        ''' <param name="parentTransformation">The matrix that holds the parent branch transformation, can be Nothing</param>
        ''' <param name="collectionInstance">The BoundaryRepresentationCollection instance created</param>
        ''' <param name="geometryItemInstances">A dictionary containing every LeafNode object and the instance bound to it. </param>
        ''' <returns>True if the boundary representation instance is created.</returns>
        <CLSCompliant(False)>
        Public Shared Overloads Function TryCreateBoundaryRepresentationInstance(owlModel As Long, actor As ReferenceGeometry.Actor3D, parentTransformation As Matrix4, ByRef collectionInstance As Long, ByRef geometryItemInstances As Dictionary(Of ReferenceGeometry.Geometry3DLeafNode, Long)) As Boolean
            ' Rejects a zero model handle, an actor without geometry or an actor with no faces
            ' before the leaf nodes are read. On False the ByRef outputs are left as the caller
            ' passed them.
            If owlModel = 0 OrElse Not actor.HasGeometry OrElse actor.FaceCount = 0 Then
                Return False
            End If
            Dim nodes As ReadOnlyCollection(Of ReferenceGeometry.Geometry3DLeafNode)
            nodes = actor.GeometryNode.GetLeafNodes()
            ' An actor whose geometry node yields Nothing or no leaf nodes also fails, so the list
            ' overload is only reached with at least one node.
            If nodes Is Nothing OrElse nodes.Count = 0 Then
                Return False
            End If
            ' The read-only collection is copied into a List so the list overload can do the work.
            ' That overload repeats the actor checks.
            Return TryCreateBoundaryRepresentationInstance(owlModel, actor, nodes.ToList, parentTransformation, collectionInstance, geometryItemInstances)
        End Function

        ''' <summary>
        ''' Creates and returns a boundary representation instance for a LeafNode and a pretransformation matrix
        ''' </summary>
        ''' <param name="owlModel">The owlModel in which the instance is to be created</param>
        ''' <param name="actor">The actor to be converted into a boundary representation</param>
        ''' <param name="leafNodes">The leaf nodes to be converted</param>
        ''' <param name="parentTransformation">The matrix that holds the parent branch transformation, can be Nothing</param>
        ''' <param name="collectionInstance">The BoundaryRepresentationCollection instance created</param>
        ''' <param name="geometryItemInstances">A dictionary containing every LeafNode object and the instance bound to it. </param>
        ''' <returns>True if the boundary representation instance is created.</returns>
        <CLSCompliant(False)>
        Public Shared Overloads Function TryCreateBoundaryRepresentationInstance(owlModel As Long, actor As ReferenceGeometry.Actor3D, leafNodes As List(Of ReferenceGeometry.Geometry3DLeafNode), parentTransformation As Matrix4, ByRef collectionInstance As Long, ByRef geometryItemInstances As Dictionary(Of ReferenceGeometry.Geometry3DLeafNode, Long)) As Boolean
            ' The actor checks are repeated here because this overload is also public and can be
            ' called directly with a caller-chosen subset of leaf nodes.
            If owlModel = 0 OrElse Not actor.HasGeometry OrElse actor.FaceCount = 0 Then
                Return False
            End If
            ' An empty list fails here, which also guarantees that the ReDim below sizes the array
            ' to at least one element.
            If leafNodes Is Nothing OrElse leafNodes.Count = 0 Then
                Return False
            End If
            Dim classBr, classBrCollection As Long
            Dim propVertices, propFaces As Long
            Dim propBrCollection As Long
            ' Handles for the plain boundary representation and the collection are looked up once,
            ' outside the loop. The matrix-related handles are looked up per node inside the
            ' transformed branch.
            classBr = GeometryKernel.GetClassByName(owlModel, ClassNames.BOUNDARY_REPRESENTATION3D)
            propVertices = GeometryKernel.GetPropertyByName(owlModel, DataPropertyNames.g3do_vertices)
            propFaces = GeometryKernel.GetPropertyByName(owlModel, DataPropertyNames.g3do_faces)
            classBrCollection = GeometryKernel.GetClassByName(owlModel, ClassNames.BOUNDARY_REPRESENTATION_COLLECTION3D)
            propBrCollection = GeometryKernel.GetPropertyByName(owlModel, BoundaryRepresentationCollection3D_properties.g3do_boundaryRepresentationPart)
            ' tr is shared across iterations, so after the loop it only holds the matrix instance
            ' of the last transformed node.
            Dim brInstance, tr As Long

            ' A new dictionary is filled here and later replaces the caller's
            ' geometryItemInstances entirely instead of being merged into it. Passing the same
            ' node twice throws, since Dictionary.Add rejects duplicate keys.
            Dim itemInstances As New Dictionary(Of ReferenceGeometry.Geometry3DLeafNode, Long)
            For Each node In leafNodes
                ' A boundary representation is created for every node, including nodes that are
                ' later wrapped.
                brInstance = GeometryKernel.CreateInstance(classBr, String.Empty)

                ' pt depends only on parentTransformation, so it has the same value on every
                ' iteration. It is Nothing when no matrix is given or when IsIdentityMatrix
                ' reports the matrix as identity, and otherwise it is the matrix itself, so an
                ' identity parent yields unwrapped instances just as Nothing does.
                Dim pt As Matrix4 = Nothing
                If parentTransformation IsNot Nothing Then
                    If Not IsIdentityMatrix(parentTransformation.Get) Then
                        pt = parentTransformation
                    End If
                End If

                Dim vertices() As Double = Nothing
                Dim faces() As Long = Nothing
                ' Vertices and face indices come from the node itself. Both arrays must be filled
                ' by this call, since their Length is read on the next lines and passed as the
                ' element count.
                node.GetFaceArrays(False, vertices, faces)
                GeometryKernel.SetDataTypeProperty(brInstance, propFaces, faces, faces.Length)
                GeometryKernel.SetDataTypeProperty(brInstance, propVertices, vertices, vertices.Length)

                ' With a non-identity parent, the boundary representation is wrapped in a bounding
                ' box instance that also references a new matrix instance holding the
                ' transformation.
                If pt IsNot Nothing Then
                    ' The array returned by pt.Get is read by index up to 14.
                    Dim transformation As Double() = pt.Get

                    Dim classBoundingBox As Long = GeometryKernel.GetClassByName(owlModel, ClassNames.BOUNDING_BOX3D)
                    Dim classMatrix As Long = GeometryKernel.GetClassByName(owlModel, ClassNames.MATRIX4)
                    Dim propBrBoundBox As Long = GeometryKernel.GetPropertyByName(owlModel, BoundaryRepresentation3D_properties.g3do_boundingBox)
                    Dim propBrTransformation As Long = GeometryKernel.GetPropertyByName(owlModel, BoundaryRepresentation3D_properties.g3do_matrix4)
                    Dim propMatrixElement1 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element11)
                    Dim propMatrixElement2 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element21)
                    Dim propMatrixElement3 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element31)
                    Dim propMatrixElement4 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element12)
                    Dim propMatrixElement5 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element22)
                    Dim propMatrixElement6 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element32)
                    Dim propMatrixElement7 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element13)
                    Dim propMatrixElement8 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element23)
                    Dim propMatrixElement9 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element33)
                    Dim propMatrixElement10 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element14)
                    Dim propMatrixElement11 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element24)
                    Dim propMatrixElement12 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element34)
                    Dim boundingBox As Long = GeometryKernel.CreateInstance(classBoundingBox, String.Empty)
                    tr = GeometryKernel.CreateInstance(classMatrix, String.Empty)
                    ' The 16-value array is read in groups of four. The first three values of
                    ' group c go to element1c, element2c and element3c, and the fourth value of
                    ' each group (indices 3, 7, 11 and 15) is never written; for example, indices
                    ' 12, 13 and 14 become element14, element24 and element34.
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement1, ToObject(transformation(0)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement2, ToObject(transformation(1)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement3, ToObject(transformation(2)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement4, ToObject(transformation(4)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement5, ToObject(transformation(5)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement6, ToObject(transformation(6)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement7, ToObject(transformation(8)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement8, ToObject(transformation(9)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement9, ToObject(transformation(10)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement10, ToObject(transformation(12)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement11, ToObject(transformation(13)), 1)
                    GeometryKernel.SetDataTypeProperty(tr, propMatrixElement12, ToObject(transformation(14)), 1)
                    ' The wrapper holds the matrix and the boundary representation as
                    ' single-element object properties, under the property handles looked up
                    ' above.
                    GeometryKernel.SetObjectTypeProperty(boundingBox, propBrTransformation, {tr}, 1)
                    GeometryKernel.SetObjectTypeProperty(boundingBox, propBrBoundBox, {brInstance}, 1)
                    ' The dictionary maps each node to the outermost instance created for it: the
                    ' wrapper in this branch, and the bare boundary representation in the Else
                    ' branch.
                    itemInstances.Add(node, boundingBox)
                Else
                    itemInstances.Add(node, brInstance)
                End If
            Next node

            Dim brInstanceArray() As Long
            ' The collection's parts are the dictionary's values copied into an array. Its size is
            ' the number of entries, which equals the node count because each node is added once.
            ReDim brInstanceArray(itemInstances.Count - 1)
            Dim i As Integer = 0
            For Each itemInstance As Long In itemInstances.Values
                brInstanceArray(i) = itemInstance
                i = i + 1
            Next
            ' One collection instance references every per-node instance. The collection and the
            ' dictionary are written to the ByRef outputs only after every node has been
            ' processed, so an exception part-way through leaves both outputs unchanged.
            Dim brCollection As Long = GeometryKernel.CreateInstance(classBrCollection, String.Empty)
            GeometryKernel.SetObjectTypeProperty(brCollection, propBrCollection, brInstanceArray, brInstanceArray.Length)
            collectionInstance = brCollection
            geometryItemInstances = itemInstances

            Return True
        End Function

        ''' <summary>
        ''' Creates and returns a boundary representation instance for the API3D actor
        ''' </summary>
        ''' <param name="owlModel">The owlModel in which the instance is to be created</param>
        ''' <param name="actor">The actor to be converted into a boundary representation</param>
        ''' <param name="applyBranchTransformation">If the branch transformation is to be applied to the vertices
        ''' <para>This should be true if the boundary represenation is used as a 
        ''' nested geometry of a porduct or similar.</para>
        ''' </param>
        ''' <returns>True if the boundary representation instance is created.</returns>
        Public Shared Overloads Function TryCreateBoundaryRepresentationInstance(owlModel As Long, actor As ReferenceGeometry.Actor3D, applyBranchTransformation As Boolean, ByRef instance As Long) As Boolean
            ' Only this entry point checks the model handle, because the private overload it calls
            ' does not check it.
            If owlModel = 0 Then Return False
            ' Nothing is passed as the transformation, so this path returns the bare boundary
            ' representation and never a bounding box wrapper.
            If TryCreateBoundaryRepresentationInstance(owlModel, actor, Nothing, applyBranchTransformation, instance) Then
                Return True
            Else
                Return False
            End If
        End Function

        Private Shared Overloads Function TryCreateBoundaryRepresentationInstance(owlModel As Long, actor As ReferenceGeometry.Actor3D, transformation As Double(), applyBranchTransformation As Boolean, ByRef instance As Long) As Boolean
            ' Unlike the leaf-node overloads, this one turns the actor's whole face arrays into a
            ' single boundary representation instead of creating one per leaf node.
            If Not actor.HasGeometry OrElse actor.FaceCount = 0 Then Return False
            Dim brInstance As Long
            Dim classBr As Long
            Dim propVertices, propFaces As Long
            Dim vertices() As Double
            Dim faces() As Long
            classBr = GeometryKernel.GetClassByName(owlModel, ClassNames.BOUNDARY_REPRESENTATION3D)
            propVertices = GeometryKernel.GetPropertyByName(owlModel, DataPropertyNames.g3do_vertices)
            propFaces = GeometryKernel.GetPropertyByName(owlModel, DataPropertyNames.g3do_faces)
            brInstance = GeometryKernel.CreateInstance(classBr, String.Empty)

            vertices = Nothing
            faces = Nothing
            ' applyBranchTransformation chooses between face arrays whose vertices already have
            ' the actor's branch transformation applied and arrays without it.
            If applyBranchTransformation Then
                actor.GetFaceArrays(vertices, faces)
            Else
                actor.GetFaceArraysWithoutBranchTransformation(vertices, faces)
            End If
            ' faces and vertices must be filled by the call above, because their lengths are
            ' passed as the element counts.
            GeometryKernel.SetDataTypeProperty(brInstance, propFaces, faces, faces.Length)
            GeometryKernel.SetDataTypeProperty(brInstance, propVertices, vertices, vertices.Length)

            ' A transformation array must have at least 15 entries, since index 14 is read, and
            ' index 15 is ignored. The result is wrapped the same way as in the leaf-node
            ' overload.
            If transformation IsNot Nothing Then
                Dim classBoundingBox As Long = GeometryKernel.GetClassByName(owlModel, ClassNames.BOUNDING_BOX3D)
                Dim classMatrix As Long = GeometryKernel.GetClassByName(owlModel, ClassNames.MATRIX4)
                Dim propBrBoundBox As Long = GeometryKernel.GetPropertyByName(owlModel, BoundaryRepresentation3D_properties.g3do_boundingBox)
                Dim propBrTransformation As Long = GeometryKernel.GetPropertyByName(owlModel, BoundaryRepresentation3D_properties.g3do_matrix4)
                Dim propMatrixElement1 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element11)
                Dim propMatrixElement2 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element21)
                Dim propMatrixElement3 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element31)
                Dim propMatrixElement4 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element12)
                Dim propMatrixElement5 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element22)
                Dim propMatrixElement6 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element32)
                Dim propMatrixElement7 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element13)
                Dim propMatrixElement8 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element23)
                Dim propMatrixElement9 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element33)
                Dim propMatrixElement10 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element14)
                Dim propMatrixElement11 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element24)
                Dim propMatrixElement12 As Long = GeometryKernel.GetPropertyByName(owlModel, Matrix4_properties.element34)
                Dim boundingBox As Long = GeometryKernel.CreateInstance(classBoundingBox, String.Empty)
                Dim tr As Long = GeometryKernel.CreateInstance(classMatrix, String.Empty)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement1, ToObject(transformation(0)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement2, ToObject(transformation(1)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement3, ToObject(transformation(2)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement4, ToObject(transformation(4)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement5, ToObject(transformation(5)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement6, ToObject(transformation(6)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement7, ToObject(transformation(8)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement8, ToObject(transformation(9)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement9, ToObject(transformation(10)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement10, ToObject(transformation(12)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement11, ToObject(transformation(13)), 1)
                GeometryKernel.SetDataTypeProperty(tr, propMatrixElement12, ToObject(transformation(14)), 1)
                GeometryKernel.SetObjectTypeProperty(boundingBox, propBrTransformation, {tr}, 1)
                GeometryKernel.SetObjectTypeProperty(boundingBox, propBrBoundBox, {brInstance}, 1)
                ' instance receives the wrapper when a transformation is given, and the boundary
                ' representation itself otherwise.
                instance = boundingBox
            Else
                instance = brInstance
            End If

            ' A zero handle is treated as failure. Because instance is already assigned, a False
            ' from this check leaves the ByRef output at 0, whereas a False from the early actor
            ' check leaves it unchanged.
            If instance = 0 Then
                Return False
            End If
            Return True
        End Function

#End Region

#End Region

    End Class

End Namespace
