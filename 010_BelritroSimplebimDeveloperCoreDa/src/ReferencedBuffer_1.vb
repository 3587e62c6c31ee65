' Turns raw triangle meshes into compacted, indexed buffers. Each writer first merges vertices,
' and normals where present, that compare equal as dictionary keys, keeping first-seen order, then
' writes remapped triangle indices and the unique coordinates. WriteIndexedTrianglesWithNormals
' and WriteIndexedMixed follow the same order: ResetBuffers, the merge pass, the count setters,
' AllocateDataBuffers, then the index and data writes. The maps are local to each call, so only
' the buffer fields and the counts passed to the Set methods outlive a call. The two submesh entry
' points forward to the mixed writers with no separate edge vertices.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Friend NotInheritable Class ReferencedBuffer
    Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup

    ''' <summary>
    ''' The buffers are typed Object, so Add is resolved at run time; they are filled only after
    ''' AllocateDataBuffers.
    ''' </summary>
    Private vertexBuffer As Object
    Private normalBuffer As Object
    Private vertexIndexBuffer As Object
    Private normalIndexBuffer As Object
    Private edgeIndexBuffer As Object
    ''' <summary>
    ''' WriteIndexedMixed also writes edge indices with this vertex format.
    ''' </summary>
    Private vertexIndexFormat As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
    Private normalIndexFormat As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
    Private Const IndexTripletSize As Integer = 12

    ''' <summary>
    ''' Removes duplicate vertices and normals before the buffers are written.
    ''' </summary>
    ''' <param name="vertices">Six values per vertex: the position followed by the normal.</param>
    ''' <param name="vIndices"></param>
    ''' <param name="vCount">Number of vertices.</param>
    ''' <param name="fCount"></param>
    ''' <remarks></remarks>
    Friend Overrides Sub WriteIndexedTrianglesWithNormals(vertices() As Double, vIndices() As Integer, vCount As Integer, fCount As Integer)
        ' Positions and normals are merged independently, so an input vertex can get a different
        ' compacted number in each list; vMap and nMap map each input vertex number to those
        ' numbers. Example: positions A,B,A, all with normal N, give vMap {0→0,1→1,2→0}, vList
        ' [A,B], nMap {0→0,1→0,2→0} and nList [N].
        Dim fIndex As Integer
        Dim vNode As Vertex3D
        Dim nNode As VertexNormal3D
        Dim vCounter As Integer
        Dim nCounter As Integer
        Dim vMap As Dictionary(Of Integer, Integer)
        Dim nMap As Dictionary(Of Integer, Integer)
        Dim vList As List(Of Vertex3D)
        Dim nList As List(Of VertexNormal3D)
        Dim vmNodeMap As Dictionary(Of Vertex3D, Integer)
        Dim nmNodeMap As Dictionary(Of VertexNormal3D, Integer)
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim xn As Double
        Dim yn As Double
        Dim zn As Double

        Call ResetBuffers(fCount)
        vmNodeMap = New Dictionary(Of Vertex3D, Integer)()
        vMap = New Dictionary(Of Integer, Integer)()
        vList = New List(Of Vertex3D)()
        nmNodeMap = New Dictionary(Of VertexNormal3D, Integer)()
        nMap = New Dictionary(Of Integer, Integer)()
        nList = New List(Of VertexNormal3D)()

        ' fIndex steps by six through the interleaved array, so fIndex \ 6 is the input vertex
        ' number; that key is unique, so the Add calls on vMap and nMap cannot collide.
        For fIndex = 0 To vCount * 6 - 1 Step 6
            x = vertices(fIndex + 0)
            y = vertices(fIndex + 1)
            z = vertices(fIndex + 2)
            vNode = New Vertex3D(x, y, z)

            If Not vmNodeMap.ContainsKey(vNode) Then
                vmNodeMap.Add(vNode, vCounter)
                vMap.Add(fIndex \ 6, vCounter)
                vList.Add(vNode)
                vCounter += 1
            Else
                vMap.Add(fIndex \ 6, vmNodeMap(vNode))
            End If

            xn = vertices(fIndex + 3)
            yn = vertices(fIndex + 4)
            zn = vertices(fIndex + 5)
            nNode = New VertexNormal3D(xn, yn, zn)

            If Not nmNodeMap.ContainsKey(nNode) Then
                nmNodeMap.Add(nNode, nCounter)
                nMap.Add(fIndex \ 6, nCounter)
                nList.Add(nNode)
                nCounter += 1
            Else
                nMap.Add(fIndex \ 6, nmNodeMap(nNode))
            End If
        Next

        ' The counts must be set before AllocateDataBuffers, which is sized from the values read
        ' back through the getters.
        Call SetCounts(fCount, vmNodeMap.Count, nmNodeMap.Count)
        Call SetVertexDataCount(vList.Count)
        Call SetNormalDataCount(nList.Count)
        Call AllocateDataBuffers(GetVertexDataCount(), GetNormalDataCount())

        ' Each triangle writes its three vertex indices, then its three normal indices; an entry
        ' of vIndices not below vCount has no key in vMap or nMap, and the lookup throws
        ' KeyNotFoundException.
        For fIndex = 0 To fCount * 3 - 1 Step 3
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 0)))
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 1)))
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 2)))
            Call WriteIndex(normalIndexBuffer, normalIndexFormat, nMap(vIndices(fIndex + 0)))
            Call WriteIndex(normalIndexBuffer, normalIndexFormat, nMap(vIndices(fIndex + 1)))
            Call WriteIndex(normalIndexBuffer, normalIndexFormat, nMap(vIndices(fIndex + 2)))
        Next

        ' Coordinates are written in first-seen order, which matches the compacted numbers stored
        ' in the maps.
        For Each vNode In vList
            Call vertexBuffer.Add(vNode.X)
            Call vertexBuffer.Add(vNode.Y)
            Call vertexBuffer.Add(vNode.Z)
        Next

        For Each nNode In nList
            ' A normal rejected by IsValidNormal is still written, as (1, 0, 0), so the normal
            ' count and every normal index stay consistent.
            If IsValidNormal(nNode.Xn, nNode.Yn, nNode.Zn) Then
                Call normalBuffer.Add(nNode.Xn)
                Call normalBuffer.Add(nNode.Yn)
                Call normalBuffer.Add(nNode.Zn)
            Else
                Call normalBuffer.Add(1.0)
                Call normalBuffer.Add(0.0)
                Call normalBuffer.Add(0.0)
            End If
        Next

        vmNodeMap = Nothing
        vMap = Nothing
        vList = Nothing
        nmNodeMap = Nothing
        nMap = Nothing
        nList = Nothing
    End Sub


    ''' <summary>
    ''' No edge vertices are passed, so non-negative edge indices resolve through the face vertex
    ''' map.
    ''' </summary>
    Friend Overrides Sub WriteIndexedSubmesh(vertices() As Double, vIndices() As Integer, eIndices() As Integer, vCount As Integer, fCount As Integer, eIndexCount As Integer)
        Call Me.WriteIndexedMixed(vertices, vIndices, eIndices, Nothing, vCount, fCount, eIndexCount, 0)
    End Sub


    ''' <summary>
    ''' Forwards the same way as WriteIndexedSubmesh, but to the variant that also handles normals.
    ''' </summary>
    Friend Overrides Sub WriteIndexedSubmeshWithNormals(vertices() As Double, vIndices() As Integer, eIndices() As Integer, vCount As Integer, fCount As Integer, eIndexCount As Integer)
        Call Me.WriteIndexedMixedWithNormals(vertices, vIndices, eIndices, Nothing, vCount, fCount, eIndexCount, 0)
    End Sub


    ''' <summary>
    ''' Removes duplicate vertices, including the edge vertices, before the buffers are written.
    ''' </summary>
    ''' <param name="vertices"></param>
    ''' <param name="vIndices"></param>
    ''' <param name="eIndices">Edge indices; negative values are written unchanged.</param>
    ''' <param name="eVertices"></param>
    ''' <param name="vCount">Number of vertices.</param>
    ''' <param name="fCount"></param>
    ''' <param name="eIndexCount"></param>
    ''' <param name="eVertexCount"></param>
    ''' <remarks></remarks>
    Friend Overrides Sub WriteIndexedMixed(vertices() As Double, vIndices() As Integer, eIndices() As Integer, eVertices() As Double, vCount As Integer, fCount As Integer, eIndexCount As Integer, eVertexCount As Integer)
        ' Face and edge vertices share one merge dictionary and one list, so an edge vertex equal
        ' to a face vertex reuses that vertex's number. Example: face vertices A,B and edge
        ' vertices B,C give vList [A,B,C], vMap {0→0,1→1} and eMap {0→1,1→2}.
        Dim fIndex As Integer
        Dim vNode As Vertex3D
        Dim vCounter As Integer
        Dim eIndex As Integer
        Dim vMap As Dictionary(Of Integer, Integer)
        Dim eMap As Dictionary(Of Integer, Integer)
        Dim vList As List(Of Vertex3D)
        Dim vmNodeMap As Dictionary(Of Vertex3D, Integer)
        Dim x As Double
        Dim y As Double
        Dim z As Double

        Call ResetBuffers(fCount)
        ' The edge count is stored first and read back through GetEdgeIndexCount, both for
        ' SetEdgeCounts and for the edge loop.
        Call SetEdgeIndexCount(eIndexCount)
        vmNodeMap = New Dictionary(Of Vertex3D, Integer)()
        vMap = New Dictionary(Of Integer, Integer)()
        eMap = New Dictionary(Of Integer, Integer)()
        vList = New List(Of Vertex3D)()

        For fIndex = 0 To vCount * 3 - 1 Step 3
            x = vertices(fIndex + 0)
            y = vertices(fIndex + 1)
            z = vertices(fIndex + 2)
            vNode = New Vertex3D(x, y, z)

            If Not vmNodeMap.ContainsKey(vNode) Then
                vmNodeMap.Add(vNode, vCounter)
                vMap.Add(fIndex \ 3, vCounter)
                vList.Add(vNode)
                vCounter += 1
            Else
                vMap.Add(fIndex \ 3, vmNodeMap(vNode))
            End If
        Next

        ' eVertices is read only when eVertexCount is positive, so it may be Nothing otherwise, as
        ' the submesh forwarders pass it.
        If eVertexCount > 0 Then
            For fIndex = 0 To eVertexCount * 3 - 1 Step 3
                x = eVertices(fIndex + 0)
                y = eVertices(fIndex + 1)
                z = eVertices(fIndex + 2)
                vNode = New Vertex3D(x, y, z)

                If Not vmNodeMap.ContainsKey(vNode) Then
                    vmNodeMap.Add(vNode, vCounter)
                    eMap.Add(fIndex \ 3, vCounter)
                    vList.Add(vNode)
                    vCounter += 1
                Else
                    eMap.Add(fIndex \ 3, vmNodeMap(vNode))
                End If
            Next
        End If

        ' This path writes no normals, so both normal counts are zero.
        Call SetCounts(fCount, vList.Count, 0)
        Call SetVertexDataCount(vList.Count)
        Call SetNormalDataCount(0)
        Call SetEdgeCounts(GetEdgeIndexCount(), vList.Count, 0)
        Call AllocateDataBuffers(GetVertexDataCount(), GetNormalDataCount())

        For fIndex = 0 To fCount * 3 - 1 Step 3
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 0)))
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 1)))
            Call WriteIndex(vertexIndexBuffer, vertexIndexFormat, vMap(vIndices(fIndex + 2)))
        Next

        For Each vNode In vList
            Call vertexBuffer.Add(vNode.X)
            Call vertexBuffer.Add(vNode.Y)
            Call vertexBuffer.Add(vNode.Z)
        Next

        ' A non-negative edge index refers to eVertices when eVertexCount is nonzero and to the
        ' face vertices otherwise. In that second case, an index not below vCount throws in the
        ' vMap lookup.
        For fIndex = 0 To GetEdgeIndexCount() - 1
            eIndex = eIndices(fIndex)
            If eIndex < 0 Then
                Call WriteIndex(edgeIndexBuffer, vertexIndexFormat, eIndex)
            ElseIf eVertexCount <> 0 Then
                Call WriteIndex(edgeIndexBuffer, vertexIndexFormat, eMap(eIndices(fIndex)))
            Else
                Call WriteIndex(edgeIndexBuffer, vertexIndexFormat, vMap(eIndices(fIndex)))
            End If
        Next

        vmNodeMap = Nothing
        vMap = Nothing
        vList = Nothing
    End Sub

End Class
