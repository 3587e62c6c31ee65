' Builds 4x4 placement matrices from model data read through the engine's SDAI-style calls, and
' walks related object graphs through the geometry kernel. Both placement functions fill an origin
' and two direction vectors, falling back to defaults for anything the model lacks, then derive
' the third axis with a cross product and pack the three axes and the origin into one matrix.
' ComputeLocalPlacement also climbs a parent chain recursively, multiplying each parent's matrix
' onto the child's. The two traversal subs call each other until they reach an instance that is
' neither expandable class. The helpers pin managed buffers for native calls and copy native Int64
' arrays into managed ones.
Imports System.Runtime.InteropServices

Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' Returns the matrix for the first non-zero item found under the first instance of the named
    ''' extent that has one, or identity if the extent, its aggregates or their items yield nothing.
    ''' </summary>
    Friend Shared Function ComputeAxisPlacement(ByVal model As Int64) As Belritro.simplebim.Developer.Core.Math.[Double].Matrix4
        Dim coordinates As Int64, refRatios As Int64, axisRatios As Int64
        Dim extent As Int64, extentCount As Int64, extentIndex As Integer

        extent = 0
        extentCount = 0
        ' The extent handle and its member count drive the outer loop. An empty extent gives a
        ' count of 0, so the loop body never runs and identity is returned.
        extent = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetEntityExtentBN(model, StringResources.GetString(5286))
        extentCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(extent)

        ' The Return inside the inner loop ends the search at the first usable item. Later extent
        ' members and items are never read.
        For extentIndex = 0 To extentCount - 1
            Dim instance As Int64
            instance = 0
            Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(extent, extentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, instance)
            If instance <> 0 Then
                Dim itemCount As Int64, items As Int64, itemIndex As Integer
                items = 0
                ' items receives the instance's aggregate attribute. If the call leaves it at 0,
                ' the member count is expected to be 0 and the inner loop is skipped.
                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(instance, StringResources.GetString(5310), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, items)
                itemCount = 0
                itemCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(items)

                For itemIndex = 0 To itemCount - 1
                    Dim item As Int64
                    item = 0
                    Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(items, itemIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, item)
                    If item <> 0 Then
                        Dim placement As Int64, location As Int64, axis As Int64, refDirection As Int64
                        Dim componentIndex As Integer
                        Dim origin() As Double, axisValues() As Double, refValues() As Double

                        placement = 0
                        ' placement is read from the item, and location, axis and refDirection are
                        ' all then read from placement.
                        Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(item, StringResources.GetString(5358), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, placement)
                        location = 0
                        ' These defaults are a zero origin, a z axis of (0,0,1) and an x axis of
                        ' (1,0,0). Each one stays in the matrix whenever the matching attribute is
                        ' absent or has fewer than three components.
                        origin = New Double() {0, 0, 0}
                        axisValues = New Double() {0, 0, 1}
                        refValues = New Double() {1, 0, 0}

                        ' AndAlso short-circuits, so the coordinate list is only read when the
                        ' location attribute call returned non-zero. Both calls must succeed
                        ' before origin is touched.
                        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(placement, StringResources.GetString(5404), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, location) <> 0 AndAlso
                           Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(location, StringResources.GetString(5424), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, coordinates) <> 0 Then
                            Dim coordinateCount As Int64
                            coordinateCount = 0
                            coordinateCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(coordinates)
                            ' Min caps the copy at three components. A two-value point such as (4,
                            ' 7) gives origin (4, 7, 0), and a fourth value would be ignored, so
                            ' origin can never be indexed past its end.
                            For componentIndex = 0 To System.Math.Min(coordinateCount, origin.Length) - 1
                                Dim value As Double
                                value = 0.0
                                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(coordinates, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                                origin(componentIndex) = value
                            Next componentIndex
                        End If

                        axis = 0
                        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(placement, StringResources.GetString(5450), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, axis) <> 0 AndAlso
                           Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(axis, StringResources.GetString(5462), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, axisRatios) <> 0 Then
                            Dim axisCount As Int64
                            axisCount = 0
                            axisCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(axisRatios)
                            ' The same capping applies to the axis. A missing or short list keeps
                            ' the remaining components of (0,0,1).
                            For componentIndex = 0 To System.Math.Min(axisCount, axisValues.Length) - 1
                                Dim value As Double
                                value = 0.0
                                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(axisRatios, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                                axisValues(componentIndex) = value
                            Next componentIndex
                        End If

                        refDirection = 0
                        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(placement, StringResources.GetString(5496), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, refDirection) <> 0 AndAlso
                           Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(refDirection, StringResources.GetString(5524), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, refRatios) <> 0 Then
                            Dim refCount As Int64
                            refCount = 0
                            refCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(refRatios)
                            ' Reference direction components overwrite the default (1,0,0) in the
                            ' same capped way.
                            For componentIndex = 0 To System.Math.Min(refCount, refValues.Length) - 1
                                Dim value As Double
                                value = 0.0
                                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(refRatios, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                                refValues(componentIndex) = value
                            Next componentIndex
                        End If

                        Dim xAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3, zAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3
                        xAxis = New Belritro.simplebim.Developer.Core.Math.[Double].Vector3(refValues(0), refValues(1), refValues(2))
                        zAxis = New Belritro.simplebim.Developer.Core.Math.[Double].Vector3(axisValues(0), axisValues(1), axisValues(2))
                        ' y is z × x. With the defaults, (0,0,1) × (1,0,0) = (0,1,0), which gives
                        ' a right-handed frame. The vectors are used as read, and nothing
                        ' normalises or orthogonalises them.
                        Dim yAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3 = zAxis.Cross(xAxis)

                        Dim transform As Belritro.simplebim.Developer.Core.Math.[Double].Matrix4
                        ' The matrix holds x, y and z in its first three groups of four, each
                        ' ending in 0, and origin in the last group, ending in 1.
                        ' ComputeLocalPlacement packs its result the same way.
                        transform = New Belritro.simplebim.Developer.Core.Math.[Double].Matrix4(xAxis.mX, xAxis.mY, xAxis.mZ, 0, yAxis.mX, yAxis.mY, yAxis.mZ, 0, zAxis.mX, zAxis.mY, zAxis.mZ, 0, origin(0), origin(1), origin(2), 1)
                        Return transform
                    End If
                Next itemIndex
            End If
        Next extentIndex

        ' The identity matrix is returned when no extent member produced a non-zero item.
        Return New Belritro.simplebim.Developer.Core.Math.[Double].Matrix4(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)
    End Function

    ''' <summary>
    ''' Builds the matrix of one placement from its relative placement, then composes it with the
    ''' parent placement's matrix. The chain is followed until an element has no parent attribute.
    ''' </summary>
    Friend Shared Function ComputeLocalPlacement(ByVal placement As Int64) As Belritro.simplebim.Developer.Core.Math.[Double].Matrix4
        Dim coordinates As Int64, refRatios As Int64, axisRatios As Int64
        Dim relativePlacement As Int64, parentPlacement As Int64, componentIndex As Integer

        relativePlacement = 0
        parentPlacement = 0
        ' Without a relative placement the result is identity, and the parent attribute is not
        ' consulted at all. Such an element therefore also cuts off everything above it in the
        ' chain.
        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(placement, StringResources.GetString(5558), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, relativePlacement) = 0 Then
            Return New Belritro.simplebim.Developer.Core.Math.[Double].Matrix4(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)
        End If

        Dim origin() As Double, axisValues() As Double, refValues() As Double
        Dim location As Int64, axis As Int64, refDirection As Int64

        location = 0
        origin = New Double() {0, 0, 0}
        axisValues = New Double() {0, 0, 1}
        refValues = New Double() {1, 0, 0}

        ' The origin is read with the same default and three-component cap as in
        ' ComputeAxisPlacement.
        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(relativePlacement, StringResources.GetString(5596), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, location) <> 0 AndAlso
           Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(location, StringResources.GetString(5616), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, coordinates) <> 0 Then
            Dim coordinateCount As Int64
            coordinateCount = 0
            coordinateCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(coordinates)
            For componentIndex = 0 To System.Math.Min(coordinateCount, origin.Length) - 1
                Dim value As Double
                value = 0.0
                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(coordinates, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                origin(componentIndex) = value
            Next componentIndex
        End If

        axis = 0
        ' These nested Ifs behave like the AndAlso form used for origin and refDirection: the
        ' ratios are only read when the axis instance was found.
        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(relativePlacement, StringResources.GetString(5642), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, axis) <> 0 Then
            If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(axis, StringResources.GetString(5654), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, axisRatios) <> 0 Then
                Dim axisCount As Int64
                axisCount = 0
                axisCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(axisRatios)
                For componentIndex = 0 To System.Math.Min(axisCount, axisValues.Length) - 1
                    Dim value As Double
                    value = 0.0
                    Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(axisRatios, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                    axisValues(componentIndex) = value
                Next componentIndex
            End If
        End If

        refDirection = 0
        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(relativePlacement, StringResources.GetString(5688), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, refDirection) <> 0 AndAlso
           Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(refDirection, StringResources.GetString(5716), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiAGGR, refRatios) <> 0 Then
            Dim refCount As Int64
            refCount = 0
            refCount = Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetMemberCount(refRatios)
            For componentIndex = 0 To System.Math.Min(refCount, refValues.Length) - 1
                Dim value As Double
                value = 0.0
                Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.engiGetAggrElement(refRatios, componentIndex, Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiREAL, value)
                refValues(componentIndex) = value
            Next componentIndex
        End If

        Dim xAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3 = New Belritro.simplebim.Developer.Core.Math.[Double].Vector3(refValues(0), refValues(1), refValues(2))
        Dim zAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3 = New Belritro.simplebim.Developer.Core.Math.[Double].Vector3(axisValues(0), axisValues(1), axisValues(2))
        ' The y axis comes from z × x here too, so the default axes again give (0,1,0).
        Dim yAxis As Belritro.simplebim.Developer.Core.Math.[Double].Vector3 = zAxis.Cross(xAxis)

        Dim transform As Belritro.simplebim.Developer.Core.Math.[Double].Matrix4
        ' The axis and origin layout matches the matrix built in ComputeAxisPlacement.
        transform = New Belritro.simplebim.Developer.Core.Math.[Double].Matrix4(xAxis.mX, xAxis.mY, xAxis.mZ, 0, yAxis.mX, yAxis.mY, yAxis.mZ, 0, zAxis.mX, zAxis.mY, zAxis.mZ, 0, origin(0), origin(1), origin(2), 1)

        ' The parent's full matrix, computed recursively, is the left operand, and this element's
        ' transform is the right. Swapping the operands changes the result whenever the rotations
        ' differ.
        If Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetAttrBN(placement, StringResources.GetString(5750), Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiINSTANCE, parentPlacement) <> 0 Then
            Return ComputeLocalPlacement(parentPlacement) * transform
        End If
        Return transform
    End Function

    ''' <summary>
    ''' Encodes text as zero-terminated UTF-8, pins the bytes and returns their address as an Int64
    ''' for native calls that take a string pointer.
    ''' </summary>
    Friend Shared Function PinUtf8String(ByVal text As String) As Int64
        ' New Byte(32768) allocates 32769 elements. The next statement replaces the buffer with a
        ' fresh array sized to the encoded text and its terminating zero byte.
        Static scratchBuffer As Byte() = New Byte(32768) {}

        ' UTF-8 length can exceed the character count: "é" encodes to 2 bytes.
        scratchBuffer = System.Text.Encoding.UTF8.GetBytes(text & vbNullChar)
        ' The returned address stays valid only until the next PinObjectAddress call, because that
        ' call frees this pin. Any later pin, from this or another caller, invalidates it.
        Return PinObjectAddress(scratchBuffer)
    End Function

    ''' <summary>
    ''' Pins target and returns the address of its data. At most one object is pinned at a time
    ''' through the shared _pinnedTarget handle.
    ''' </summary>
    Private Shared Function PinObjectAddress(ByVal target As Object) As Int64
        Dim handle As GCHandle
        ' A pinned handle needs blittable content; byte and number arrays qualify, and other
        ' objects make Alloc throw.
        ' The object stays pinned until the next call, which releases the previous pin.
        If _pinnedTarget.IsAllocated Then _pinnedTarget.Free()
        handle = GCHandle.Alloc(target, GCHandleType.Pinned)
        _pinnedTarget = handle
        ' For a pinned array, AddrOfPinnedObject gives the address of element 0, not of the array
        ' object header.
        Dim address As Int64, pointer As IntPtr = handle.AddrOfPinnedObject()

        address = pointer.ToInt64()
        Return address
    End Function

    ''' <summary>
    ''' This field holds the single live pin. Its default value is not allocated, so the first call
    ''' skips Free.
    ''' </summary>
    Private Shared _pinnedTarget As GCHandle

    ''' <summary>
    ''' Instances of ClassHandle1 are expanded through their ObjectTypeProperty array. Every other
    ''' instance goes to CalculateLeafInstance. The reserved arguments are not read.
    ''' </summary>
    Private Shared Sub TraverseRelatedObjects(ByVal model As Int64, ByVal instance As Int64, ByVal reserved1 As Int64, ByVal reserved2 As Int64, ByVal reserved3 As Int64, ByVal context As Int64)
        ' Only instances whose class equals ClassHandle1 are expanded. Everything else ends at
        ' CalculateLeafInstance with zero for all four trailing arguments.
        If Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetInstanceClass(instance) = ClassHandle1 Then
            Dim count As Int64
            Dim buffer As IntPtr
            count = 0
            ' The kernel fills buffer and count with the Int64 handles held in ObjectTypeProperty.
            Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetObjectTypeProperty(instance, ObjectTypeProperty, buffer, count)
            Dim index As Int64, related() As Int64
            ' ReadLongArray returns Nothing for a zero pointer, which skips the loop even if count
            ' is non-zero.
            related = ReadLongArray(buffer, count)
            If related IsNot Nothing Then
                For index = 0 To count - 1
                    ' Each related handle goes to TraverseChildObjects. That sub may hand it back
                    ' here, so the two subs recurse into each other.
                    TraverseChildObjects(model, related(index), context)
                Next
            End If
        Else
            CalculateLeafInstance(model, instance, 0, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors TraverseRelatedObjects for ClassHandle2. Instances of that class are expanded
    ''' recursively, and every other instance goes back to TraverseRelatedObjects.
    ''' </summary>
    Private Shared Sub TraverseChildObjects(ByVal model As Int64, ByVal instance As Int64, ByVal context As Int64)
        If Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetInstanceClass(instance) = ClassHandle2 Then
            Dim index As Int64, count As Int64
            Dim buffer As IntPtr
            count = 0
            Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetObjectTypeProperty(instance, ObjectTypeProperty, buffer, count)
            Dim children() As Int64
            children = ReadLongArray(buffer, count)
            If children IsNot Nothing Then
                For index = 0 To count - 1
                    ' Children of a ClassHandle2 instance are themselves checked against
                    ' ClassHandle2, so nested groups of that class are flattened to any depth.
                    TraverseChildObjects(model, children(index), context)
                Next
            End If
        Else
            ' TraverseRelatedObjects receives zero for every trailing argument here, including
            ' context.
            TraverseRelatedObjects(model, instance, 0, 0, 0, 0)
        End If
    End Sub

    Private Shared Function TryLoadMesh(ByVal model As Int64, ByVal instance As Int64, ByRef y As Single(), ByRef z As Int32()) As Boolean
        Dim owlInstance As Int64
        Dim loaded As Boolean
        Dim buffer As IntPtr

        owlInstance = 0
        ' owlGetInstance maps the model instance to the engine-side instance whose
        ' ObjectTypeProperty is read next.
        Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.owlGetInstance(model, instance, owlInstance)

        Dim count As Int64, related() As Int64
        count = 0
        Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetObjectTypeProperty(owlInstance, ObjectTypeProperty, buffer, count)
        related = ReadLongArray(buffer, count)
        ' Only exactly one related object proceeds. Zero or several related objects return False
        ' before any traversal.
        If count <> 1 Then
            Return False
        End If
        ' Traversal starts from the single related object, using ModelHandle rather than the model
        ' argument and a context of 0.
        TraverseChildObjects(ModelHandle, related(0), 0)
        Return loaded
    End Function

    ''' <summary>
    ''' Copies count Int64 values from unmanaged memory into a new managed array. A zero pointer
    ''' gives Nothing.
    ''' </summary>
    Friend Shared Function ReadLongArray(ByVal pointer As IntPtr, ByVal count As Int64) As Int64()
        Dim values() As Int64

        If pointer = IntPtr.Zero Then Return Nothing
        ' count goes through CInt, so it must fit in an Integer. A count of 0 gives New Int64(-1),
        ' an empty array, and Marshal.Copy then copies nothing.
        values = New Int64(CInt(count) - 1) {}

        Marshal.Copy(pointer, values, 0, CInt(count))
        Return values
    End Function
End Class
End Namespace
