' Reads the first placement reachable through the model's context entities and their sub-contexts
' and turns it into a 4x4 transform, falling back to the identity matrix. It also turns text into
' pinned UTF-8 bytes whose address can be passed to native calls. BuildAlignmentMatrix walks
' handles returned by ListAccessor: first an extent of entities, then each entity's aggregate of
' sub-entities, then the placement's location, axis and reference direction, each read as a list
' of reals. GetUtf8PinnedAddress and PinObjectAddress share the one pinnedHandle field, so each
' returned address lasts only until the next call, which frees the previous pin.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Interop
Imports ResourceStrings

Namespace AsyncQueuing

    Partial Friend Class Ifc4Cubifier

        ''' <summary>
        ''' Builds the rotation and translation matrix of the first placement found in the model
        ''' </summary>
        ''' <param name="model">IFC model handle</param>
        ''' <returns>The placement matrix, or the identity matrix if no placement is found</returns>
        Private Shared Function BuildAlignmentMatrix(model As Long) As Matrix4
            Dim coordinates As Long = 0
            Dim axisRatios As Long = 0
            Dim refDirectionRatios As Long = 0
            Dim contexts As Long = 0
            Dim contextCount As Long = 0
            Dim contextIndex As Integer = 0
            ' The extent of entities of the type named by string 7490 is fetched once, and its
            ' member count bounds the outer loop; an empty extent goes straight to the identity
            ' result.
            contexts = ListAccessor.GetEntityExtent(model, StringTable.GetString(7490))
            contextCount = ListAccessor.GetMemberCount(contexts)
            If contextCount > 0 Then
                While contextIndex < contextCount
                    Dim context As Long = 0
                    ' A zero handle means no element was read at this index, so that entity is
                    ' skipped and the loop moves on.
                    ListAccessor.GetAggregationElement(contexts, contextIndex, 6, context)
                    If context <> 0 Then
                        Dim subContexts As Long = 0
                        ListAccessor.GetAttribute(context, StringTable.GetString(7514), 2, subContexts)
                        Dim subContextCount As Long = 0
                        subContextCount = ListAccessor.GetMemberCount(subContexts)
                        Dim subContextIndex As Integer = 0
                        While subContextIndex < subContextCount
                            Dim subContext As Long = 0
                            ListAccessor.GetAggregationElement(subContexts, subContextIndex, 6, subContext)
                            If subContext <> 0 Then
                                Dim placement As Long = 0
                                ListAccessor.GetAttribute(subContext, StringTable.GetString(7562), 6, placement)
                                Dim index As Integer = 0
                                Dim location As Long = 0
                                ' The defaults are origin (0,0,0), axis +Z and reference direction
                                ' +X. Any attribute that is absent keeps its default, so a
                                ' placement with only a location of (5,0,0) yields an unrotated
                                ' frame translated by 5 along X.
                                Dim origin(2) As Double
                                Dim axis As Double() = {0.0, 0.0, 1.0}
                                Dim refDirection As Double() = {1.0, 0.0, 0.0}

                                ' AndAlso stops the second read when the first returns zero, so
                                ' coordinates are read only from a location that was actually
                                ' found.
                                If ListAccessor.GetAttribute(placement, StringTable.GetString(2866), 6, location) <> 0 AndAlso ListAccessor.GetAttribute(location, StringTable.GetString(2886), 2, coordinates) <> 0 Then
                                    Dim coordinateCount As Long = 0
                                    coordinateCount = ListAccessor.GetMemberCount(coordinates)
                                    index = 0
                                    While index < coordinateCount
                                        Dim value As Double = 0.0
                                        ListAccessor.GetAggregationReal(coordinates, index, 9, value)
                                        ' The origin array has three slots, indices 0 to 2. A list
                                        ' of two values therefore fills X and Y and leaves Z at 0.
                                        origin(index) = value
                                        index += 1
                                    End While
                                End If

                                Dim axisDirection As Long = 0
                                If ListAccessor.GetAttribute(placement, StringTable.GetString(2912), 6, axisDirection) <> 0 AndAlso ListAccessor.GetAttribute(axisDirection, StringTable.GetString(2924), 2, axisRatios) <> 0 Then
                                    Dim axisCount As Long = 0
                                    axisCount = ListAccessor.GetMemberCount(axisRatios)
                                    index = 0
                                    While index < axisCount
                                        Dim value As Double = 0.0
                                        ListAccessor.GetAggregationReal(axisRatios, index, 9, value)
                                        axis(index) = value
                                        index += 1
                                    End While
                                End If

                                Dim refDirectionHandle As Long = 0
                                If ListAccessor.GetAttribute(placement, StringTable.GetString(2958), 6, refDirectionHandle) <> 0 AndAlso ListAccessor.GetAttribute(refDirectionHandle, StringTable.GetString(2924), 2, refDirectionRatios) <> 0 Then
                                    Dim refDirectionCount As Long = 0
                                    refDirectionCount = ListAccessor.GetMemberCount(refDirectionRatios)
                                    index = 0
                                    While index < refDirectionCount
                                        Dim value As Double = 0.0
                                        ListAccessor.GetAggregationReal(refDirectionRatios, index, 9, value)
                                        refDirection(index) = value
                                        index += 1
                                    End While
                                End If

                                Dim xAxis As New Vector3(refDirection(0), refDirection(1), refDirection(2))
                                Dim zAxis As New Vector3(axis(0), axis(1), axis(2))
                                ' Y is derived as Z cross X to complete a right-handed frame. With
                                ' the defaults, (0,0,1) cross (1,0,0) gives (0,1,0).
                                Dim yAxis As Vector3 = zAxis.Cross(xAxis)
                                ' Each of the first three rows holds one axis with a trailing 0,
                                ' and the fourth row holds the origin with a 1. The method returns
                                ' at the first non-zero sub-context even when none of its
                                ' attributes were read, and in that case the defaults produce the
                                ' identity.
                                Return New Matrix4(xAxis.mX, xAxis.mY, xAxis.mZ, 0.0, yAxis.mX, yAxis.mY, yAxis.mZ, 0.0, zAxis.mX, zAxis.mY, zAxis.mZ, 0.0, origin(0), origin(1), origin(2), 1.0)
                            End If
                            subContextIndex += 1
                        End While
                    End If
                    contextIndex += 1
                End While
            End If
            ' Reached only when no context yields a non-zero sub-context.
            Return New Matrix4(1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0)
        End Function

        ''' <summary>
        ''' Encodes a text as UTF-8 and returns the address of the encoded bytes
        ''' </summary>
        ''' <param name="value">Text to encode</param>
        ''' <returns>Address of the encoded bytes</returns>
        Friend Shared Function GetUtf8PinnedAddress(value As String) As Long
            Static buffer As Byte() = New Byte(32768) {}
            ' The text ends with a zero byte, as the engine reads up to it.
            buffer = Encoding.UTF8.GetBytes(value & vbNullChar)
            ' The address points into the array just created, not into the static buffer's first
            ' allocation. It stays valid only while that array remains pinned.
            Return PinObjectAddress(buffer)
        End Function

        ''' <summary>
        ''' Returns the address of an object while it is pinned
        ''' </summary>
        ''' <param name="value">Object to pin</param>
        ''' <returns>Address of the object</returns>
        Private Shared Function PinObjectAddress(value As Object) As Long
            ' A pinned handle can only be allocated for blittable objects such as a Byte array.
            ' Other objects throw ArgumentException.
            ' The object stays pinned until the next call, which releases the previous pin.
            If pinnedHandle.IsAllocated Then pinnedHandle.Free()
            ' Pinning keeps the garbage collector from moving the array, so the address handed out
            ' refers to fixed memory until the handle is freed.
            pinnedHandle = GCHandle.Alloc(value, GCHandleType.Pinned)
            Dim address As Long = pinnedHandle.AddrOfPinnedObject().ToInt64()
            Return address
        End Function

        ''' <summary>
        ''' One shared handle means only the most recently passed object is pinned at any time. A
        ''' caller must finish using an address before the next call to either method.
        ''' </summary>
        Private Shared pinnedHandle As GCHandle

    End Class

End Namespace
