' Converts an actor's geometry into instances in a geometry kernel model, as part of the
' ActorHelper class. The routine first looks up class and property ids by name. It then fills
' shared vertex and index buffers through one of twelve paths, chosen by indexing, normals and
' storage type. Finally it copies those buffers into a new mesh instance. Without a transform the
' mesh instance is the result; with one, an item instance is created that refers to both the mesh
' and a new transform instance. The buffers are reached only through accessor calls, and their
' sizing calls precede every fill and read.
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.application
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.document

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper
        ''' <summary>
        ''' Returns True with instanceId set to the new kernel instance. It returns False when the
        ''' check on actor and cache fails, when the actor yields no triangles, or when the final id
        ''' is zero. On the two early False returns instanceId keeps whatever value the caller
        ''' passed in. When transform is given it must be a Double() with at least 15 elements.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function biWyoArAD(ByVal modelId As Long, ByVal actor As Object, ByVal indexed As Boolean, ByVal transform As Object, ByVal cache As Object, ByVal withNormals As Boolean, ByRef instanceId As Long) As Boolean
            ' Used only on the fallback paths with normals, where a fresh mesh writer is built
            ' from the actor's triangles instead of reusing geometry.
            Dim mesh As P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6
            ' vertexCount and indexCount are never assigned directly; they are only handed to the
            ' fill calls below, and every later buffer size and property count rests on what those
            ' calls leave in them.
            Dim vertexCount As Integer
            Dim indexCount As Integer
            ' Starts as the count from bfk(actor), but the fallback paths with normals replace it
            ' with the size of the rebuilt triangle collection, and that value sizes the output
            ' buffers.
            Dim triangleCount As Integer
            Dim triangles As Triangle3DWithNormalsCollection

            ' Ids are looked up by name on every call, before any early return, so a False result
            ' still costs these three lookups.
            Dim meshClassId As Long = GeometryKernel.GetClassByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(42914)))
            Dim verticesPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(42962)))
            Dim indicesPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(42982)))

            ' Nothing is written to the kernel when this check fails.
            If Not QMxX9yjmz819ant8t6Ms(actor, cache) Then
                Return False
            End If

            ' geometry is later cast to whichever writer type the storage type calls for, so the
            ' object returned here must match the actor's storage type.
            Dim geometry As BoundingBoxGeometry.IBoundingBoxBuilder = CType(iKsrWfjDifKNKI3yuSr7(actor, cache), BoundingBoxGeometry.IBoundingBoxBuilder)
            ' The buffers are presized from the actor's own counts before any branch writes to
            ' them: three elements per vertex or per triangle, and four per triangle for the last.
            RY1XygjDpAYC77e1d0Y5(c4XWP6jDoveg8BYpar3D(actor) * 3)
            s43GTXjDgbRwL1bRM9YL(bfk(actor) * 3)
            IxoqrpjtJBBdHV3VLIcm(bfk(actor) * 4)
            triangleCount = bfk(actor)

            ' Indexing and normals pick one of four groups. Inside each group, Compressed storage
            ' goes through FaceGroupMeshWriter, Array storage goes through the other writer type,
            ' and any other storage goes through the actor itself or a rebuilt mesh.
            If indexed Then
                If withNormals Then
                    If UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Compressed Then
                        CType(CObj(geometry), MeshExport.FaceGroupMeshWriter).Ng3pgGHIA(vertexCount, indexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(PdO8DmjtYpR2GpPcZpq0(), Integer()))
                    ElseIf UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Array Then
                        CType(CObj(geometry), P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6).Uypnvx1pu(vertexCount, indexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()), CType(PdO8DmjtYpR2GpPcZpq0(), Integer()))
                    Else
                        ' No stored writer is used here, so a writer is built from the actor and
                        ' fed the triangle collection taken from geometry before it fills the
                        ' vertex and index buffers.
                        mesh = New P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6(CType(bfl(YDWM3MjDWhQosMk9VuEe(actor)), bKJaHjj8FR1ubRjdjGh.d2vXuyjhxGvSaRqITy3))
                        triangles = CType(bfm(geometry), Triangle3DWithNormalsCollection)
                        mesh.N0KPEU1iuf(triangles, wiMFcBjDs7FvPlqw1woS(triangles))
                        mesh.mPKP9gSqm(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                        ' Example: if the collection holds 10 triangles while bfk(actor) reported
                        ' 8, the later triangle index buffer is sized for 10.
                        triangleCount = wiMFcBjDs7FvPlqw1woS(triangles)
                    End If
                Else
                    If UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Compressed Then
                        CType(CObj(geometry), MeshExport.FaceGroupMeshWriter).Uypnvx1pu(vertexCount, indexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(PdO8DmjtYpR2GpPcZpq0(), Integer()))
                    ElseIf UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Array Then
                        CType(CObj(geometry), P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6).AxZ2VKRTF(vertexCount, indexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()), CType(PdO8DmjtYpR2GpPcZpq0(), Integer()))
                    Else
                        ' Falls back to the actor itself as an Actor3D; any other actor type makes
                        ' this CType throw an InvalidCastException.
                        CType(actor, Actor3D).FillTriangleArrays(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                        triangleCount = bfk(actor)
                    End If
                End If
            Else
                If withNormals Then
                    If UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Compressed Then
                        CType(CObj(geometry), MeshExport.FaceGroupMeshWriter).RqTF9GWlD(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                    ElseIf UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Array Then
                        CType(CObj(geometry), P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6).mPKP9gSqm(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                    Else
                        mesh = New P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6(CType(bfl(YDWM3MjDWhQosMk9VuEe(actor)), bKJaHjj8FR1ubRjdjGh.d2vXuyjhxGvSaRqITy3))
                        triangles = CType(bfm(geometry), Triangle3DWithNormalsCollection)
                        mesh.N0KPEU1iuf(triangles, wiMFcBjDs7FvPlqw1woS(triangles))
                        mesh.mPKP9gSqm(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                        triangleCount = wiMFcBjDs7FvPlqw1woS(triangles)
                    End If
                Else
                    If UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Compressed Then
                        CType(CObj(geometry), MeshExport.FaceGroupMeshWriter).TQZ8TEcGv(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                    ElseIf UH6CS5jDIkRjFd82pM0w(actor) = GeometryStorageType.Array Then
                        CType(CObj(geometry), P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6).TQZ8TEcGv(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                    Else
                        CType(actor, Actor3D).FillTriangleArrays(vertexCount, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CType(NxB4g9jDcmNSFRpVmFSp(), Integer()))
                        triangleCount = bfk(actor)
                    End If
                End If
            End If

            ' Checked only after filling, so an empty actor still runs its fill path but no kernel
            ' instance is created.
            If bfk(actor) = 0 Then
                Return False
            End If

            Dim meshInstance As Long = GeometryKernel.CreateInstance(meshClassId, "")

            ' Called again with the counts the fill produced rather than the actor's original
            ' ones.
            RY1XygjDpAYC77e1d0Y5(vertexCount * 3)
            s43GTXjDgbRwL1bRM9YL(triangleCount * 3)

            ' Indexed output copies the index buffer one to one, while the non-indexed branch
            ' emits triangle vertex indices with a -1 after each group of three.
            If indexed Then
                IxoqrpjtJBBdHV3VLIcm(indexCount)
                For i As Integer = 0 To indexCount - 1
                    ' Each Integer index passes through q2FO6njtb495XB8tuMMY into the Long buffer
                    ' that SetDataTypeProperty receives.
                    CType(ritRsHjtPTOsTQ5dR9OJ(), Long())(i) = q2FO6njtb495XB8tuMMY(CType(PdO8DmjtYpR2GpPcZpq0(), Integer())(i))
                Next
                GeometryKernel.SetDataTypeProperty(meshInstance, indicesPropertyId, CType(ritRsHjtPTOsTQ5dR9OJ(), Long()), CLng(indexCount))
            Else
                ' Four slots per triangle hold the three indices and the trailing -1.
                IxoqrpjtJBBdHV3VLIcm(triangleCount * 4)
                Dim outIndex As Integer = 0
                ' Example with two triangles: sourceIndex runs 0 to 5 and writes indices at 0, 1
                ' and 2, a -1 at 3, indices at 4, 5 and 6, and a -1 at 7. That leaves outIndex at
                ' 8, which is the count passed to the kernel.
                For sourceIndex As Integer = 0 To bfk(actor) * 3 - 1
                    CType(ritRsHjtPTOsTQ5dR9OJ(), Long())(outIndex) = q2FO6njtb495XB8tuMMY(CType(NxB4g9jDcmNSFRpVmFSp(), Integer())(sourceIndex))
                    ' True after the third index of each triangle, that is at sourceIndex 2, 5, 8
                    ' and so on.
                    If (sourceIndex + 1) Mod 3 = 0 Then
                        outIndex += 1
                        CType(ritRsHjtPTOsTQ5dR9OJ(), Long())(outIndex) = -1L
                    End If
                    outIndex += 1
                Next
                GeometryKernel.SetDataTypeProperty(meshInstance, indicesPropertyId, CType(ritRsHjtPTOsTQ5dR9OJ(), Long()), CLng(outIndex))
            End If

            ' With normals each vertex occupies six doubles, without them three; for 100 vertices
            ' that is 600 or 300 values.
            If withNormals Then
                GeometryKernel.SetDataTypeProperty(meshInstance, verticesPropertyId, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CLng(vertexCount * 6))
            Else
                GeometryKernel.SetDataTypeProperty(meshInstance, verticesPropertyId, CType(m1NIuljDLLR2G5ZM6CyU(), Double()), CLng(vertexCount * 3))
            End If

            ' Without a transform the bare mesh instance is the result and no item or transform
            ' instance is created.
            If transform Is Nothing Then
                instanceId = meshInstance
            Else
                ' The item and transform classes and the twelve matrix and offset properties are
                ' looked up only when a transform is given.
                Dim itemClassId As Long = GeometryKernel.GetClassByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43000)))
                Dim transformClassId As Long = GeometryKernel.GetClassByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43032)))
                Dim meshRefPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43048)))
                Dim transformRefPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43064)))
                Dim m11PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43080)))
                Dim m12PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43090)))
                Dim m13PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43100)))
                Dim m21PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43110)))
                Dim m22PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43120)))
                Dim m23PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43130)))
                Dim m31PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43140)))
                Dim m32PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43150)))
                Dim m33PropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43160)))
                Dim offsetXPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43170)))
                Dim offsetYPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43180)))
                Dim offsetZPropertyId As Long = GeometryKernel.GetPropertyByName(modelId, IhtvPfjD7g8XnWfVQwlK(HiddenStrings.TextsAndFlags.GetString(43190)))

                Dim itemInstance As Long = GeometryKernel.CreateInstance(itemClassId, "")
                Dim transformInstance As Long = GeometryKernel.CreateInstance(transformClassId, "")

                ' Elements are read in groups of three with one skipped after each group: 0-2, 4-6
                ' and 8-10 fill m11 to m33, and 12-14 fill the offsets, so 3, 7 and 11 are never
                ' read. Each value passes through bfn and is stored with a count of 1.
                GeometryKernel.SetDataTypeProperty(transformInstance, m11PropertyId, bfn(CType(transform, Double())(0)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m12PropertyId, bfn(CType(transform, Double())(1)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m13PropertyId, bfn(CType(transform, Double())(2)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m21PropertyId, bfn(CType(transform, Double())(4)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m22PropertyId, bfn(CType(transform, Double())(5)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m23PropertyId, bfn(CType(transform, Double())(6)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m31PropertyId, bfn(CType(transform, Double())(8)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m32PropertyId, bfn(CType(transform, Double())(9)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, m33PropertyId, bfn(CType(transform, Double())(10)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, offsetXPropertyId, bfn(CType(transform, Double())(12)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, offsetYPropertyId, bfn(CType(transform, Double())(13)), 1)
                GeometryKernel.SetDataTypeProperty(transformInstance, offsetZPropertyId, bfn(CType(transform, Double())(14)), 1)

                ' SetObjectTypeProperty takes an array plus a count, so each single reference is
                ' wrapped in a one-element array.
                Dim transformRefs As Long() = New Long(0) {}
                transformRefs(0) = transformInstance
                Dim meshRefs As Long() = New Long(0) {}
                meshRefs(0) = meshInstance

                GeometryKernel.SetObjectTypeProperty(itemInstance, transformRefPropertyId, transformRefs, 1)
                GeometryKernel.SetObjectTypeProperty(itemInstance, meshRefPropertyId, meshRefs, 1)
                ' The item, which refers to both the transform and the mesh, becomes the result
                ' instead of the mesh.
                instanceId = itemInstance
            End If

            ' A zero instance id is reported as failure.
            If instanceId = 0 Then
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
