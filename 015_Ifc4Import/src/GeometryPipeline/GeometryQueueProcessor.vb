' Reads instance properties from a native engine through pointer-and-count calls, and drains a
' blocking queue of geometry items in a single consumer loop. For each pending item,
' ProcessPendingItems points a copy callback at that item's buffers and obtains or reuses a native
' handle through ListAccessor. It wraps the handle in a DisposableResource built with the source
' and target length units, then routes the item to OutputItems or InputQueue, or drops it. The
' property keys, queues, caches and buffer indexes are shared fields used across these calls.
Imports Belritro.Simplebim.Developer.Core.Decimator
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.Ifc4
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Libraries.Ifc4.Entities
Imports Belritro.Simplebim.Developer.Core.Libraries.Ifc4.Types
Imports Belritro.Simplebim.Developer.Core.Application
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.Ifc4.Interfaces
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.Simplebim.Developer.Core.Units
Imports GeometryItems
Imports [Handles]
Imports ColorMath
Imports Options
Imports OutputModels
Imports Interop
Imports ArrayInterop
Imports ResourceStrings

Namespace GeometryPipeline
Partial Friend Class GeometryQueueProcessor
    ''' <summary>
    ''' Passed unchanged to ComputeMeshBounds and ComputeActorBounds.
    ''' </summary>
    Friend Shared ExportFlags As Integer
    ''' <summary>
    ''' ReadTransformArray reads these four property keys into slots 0 to 3 of its result.
    ''' </summary>
    Friend Shared AltKeyX As Long
    Friend Shared AltKeyY As Long
    Friend Shared AltKeyZ As Long
    Friend Shared AltKeyW As Long
    Friend Shared LongKeyA As Long
    ''' <summary>
    ''' TryReadItemGeometry follows these keys in a chain: the instance's IdKey object leads to its
    ''' HandleKey object, which holds the four channel objects.
    ''' </summary>
    Friend Shared IdKey As Long
    Friend Shared HandleKey As Long
    Friend Shared ColorKey As Long
    ''' <summary>
    ''' These four keys select the red, green, blue and alpha channel objects, in that order.
    ''' </summary>
    Friend Shared PropertyCodeBL As Long
    Friend Shared ItemKey As Long
    Friend Shared ItemIndexKey As Long
    ''' <summary>
    ''' ReadVertexArray reads these four keys into slots 0 to 3 of each channel array.
    ''' </summary>
    Friend Shared PropertyCodeBO As Long
    Friend Shared PropertyCodeBP As Long
    Friend Shared PropertyCodeBQ As Long
    Friend Shared PropertyCodeBR As Long
    ''' <summary>
    ''' ProcessPendingItems drains PendingGeometryQueue and sends each finished item to OutputItems,
    ''' or to InputQueue when QueueMappedForInput is set and actor bounds succeeded.
    ''' </summary>
    Friend Shared PendingGeometryQueue As BlockingCollection(Of GeometryItem)
    Friend Shared InputQueue As BlockingCollection(Of GeometryItem)
    Friend Shared OutputItems As BlockingCollection(Of GeometryItem)
    ''' <summary>
    ''' Both dictionaries are passed to the processing call for every item, so their entries carry
    ''' over from one item to the next.
    ''' </summary>
    Private Shared GeometryKeyByItem As ConcurrentDictionary(Of ItemId, Geometry3DItemKey)
    Private Shared MappedItemCache As ConcurrentDictionary(Of Long, MappedItemInfo)
    Private Shared IsSurfaceEnabled As Boolean
    Private Shared QueueMappedForInput As Boolean 'add mapped

    ''' <summary>
    ''' Both units are passed to each new DisposableResource.
    ''' </summary>
    Private Shared SourceUnit As LengthUnit 'IN
    Private Shared TargetUnit As LengthUnit  'OUT

    ''' <summary>
    ''' CopyPrimaryBuffer reads from FirstGeometryItem at PrimaryBufferIndex, and
    ''' CopySecondaryBuffer reads from RootNode at SecondaryBufferIndex; each index moves forward
    ''' one buffer per callback call.
    ''' </summary>
    Private Shared FirstGeometryItem As GeometryItem
    Private Shared RootNode As GeometryItem
    Private Shared PrimaryBufferIndex As Integer
    Private Shared SecondaryBufferIndex As Integer


#Region "Shared Props"

    ''' <summary>
    ''' Succeeds only if all four color channels are found. On failure, channels is left unchanged. x is
    ''' optional: if LongKeyA is missing, x keeps the caller's value.
    ''' </summary>
    Private Shared Function TryReadItemGeometry(instance As Long, ByRef channels As ColorChannels, ByRef x As Long) As Boolean
        Dim y As Boolean = False
        Dim z, ba As Long
        ' Every link in the chain must exist: a missing IdKey, HandleKey or channel object returns
        ' False.
        If TryReadFirstLong(instance, IdKey, z) Then
            TryReadLong(instance, LongKeyA, x)

            Dim c As New ColorChannels
            If TryReadFirstLong(z, HandleKey, ba) Then
                Dim bb As Long = 0
                If TryReadFirstLong(ba, ColorKey, bb) Then
                    ' A channel object that lacks some of its four values still counts as found,
                    ' because ReadVertexArray fills the missing slots with 0.
                    c.Red = ReadVertexArray(bb)

                    Dim bc As Long = 0
                    If TryReadFirstLong(ba, PropertyCodeBL, bc) Then
                        c.Green = ReadVertexArray(bc)

                        Dim bd As Long = 0
                        If TryReadFirstLong(ba, ItemKey, bd) Then
                            c.Blue = ReadVertexArray(bd)

                            Dim be As Long = 0
                            If TryReadFirstLong(ba, ItemIndexKey, be) Then
                                c.Alpha = ReadVertexArray(be)

                                channels = c
                                y = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return y
    End Function

    ''' <summary>
    ''' Returns a four-element array, with a 0 in each slot whose property is missing. For example,
    ''' if only PropertyCodeBO = 0.5 and PropertyCodeBR = 1 exist, the result is {0.5, 0, 0, 1}.
    ''' </summary>
    Private Shared Function ReadVertexArray(instance As Long) As Double()
        Dim values As Double()
        Dim x, y, z As Double
        values = New Double(3) {}

        x = 0
        If TryReadDouble(instance, PropertyCodeBO, x) Then
            values(0) = x
        End If

        y = 0
        If TryReadDouble(instance, PropertyCodeBP, y) Then
            values(1) = y
        End If

        z = 0
        If TryReadDouble(instance, PropertyCodeBQ, z) Then
            values(2) = z
        End If

        Dim a1 As Double = 0
        If TryReadDouble(instance, PropertyCodeBR, a1) Then
            values(3) = a1
        End If

        Return values
    End Function

    ''' <summary>
    ''' Works the same way as ReadVertexArray, using the AltKey properties.
    ''' </summary>
    Private Shared Function ReadTransformArray(instance As Long) As Double()
        Dim values As Double()
        Dim x, y, z As Double
        values = New Double(3) {}

        x = 0
        If TryReadDouble(instance, AltKeyX, x) Then
            values(0) = x
        End If

        y = 0
        If TryReadDouble(instance, AltKeyY, y) Then
            values(1) = y
        End If

        z = 0
        If TryReadDouble(instance, AltKeyZ, z) Then
            values(2) = z
        End If

        Dim a1 As Double = 0
        If TryReadDouble(instance, AltKeyW, a1) Then
            values(3) = a1
        End If

        Return values
    End Function


    ''' <summary>
    ''' The engine returns a pointer and an element count. A count of 0 means the property is absent
    ''' and value is untouched. Only the first element is used.
    ''' </summary>
    Private Shared Function TryReadDouble(instance As Long, rdfProperty As Long, ByRef value As Double) As Boolean
        Dim found As Boolean
        Dim buffer As IntPtr
        Dim count As Long = 0
        ' The engine fills buffer with a native pointer and sets count to the number of elements
        ' behind it.
        Ifc2.Engine.GetDatatypeProperty(instance, rdfProperty, buffer, count)

        If count = 0 Then
            found = False
        Else
            ' ArrayMarshal copies count doubles from native memory into a managed array before the
            ' first element is taken.
            Dim items() As Double = ArrayMarshal.ReadDoubleArray(buffer, count)
            value = items(0)
            found = True
        End If

        Return found
    End Function


    ''' <summary>
    ''' Works like TryReadDouble for integer values. value is left untouched when the property is
    ''' absent, which lets TryReadItemGeometry keep the caller's x.
    ''' </summary>
    Private Shared Function TryReadLong(instance As Long, rdfProperty As Long, ByRef value As Long) As Boolean
        Dim found As Boolean
        Dim buffer As IntPtr
        Dim count As Long = 0
        Ifc2.Engine.GetDatatypeProperty(instance, rdfProperty, buffer, count)

        If count = 0 Then
            found = False
        Else
            Dim items() As Long = ArrayMarshal.ReadLongArray(buffer, count)
            value = items(0)
            found = True
        End If

        Return found
    End Function

    ''' <summary>
    ''' Uses GetObjectTypeProperty, so the value is a referenced instance handle. That handle can
    ''' serve as the instance in the next lookup of a chain.
    ''' </summary>
    Private Shared Function TryReadFirstLong(instance As Long, rdfProperty As Long, ByRef value As Long) As Boolean
        Dim found As Boolean
        Dim buffer As IntPtr
        Dim count As Long = 0
        Ifc2.Engine.GetObjectTypeProperty(instance, rdfProperty, buffer, count)

        If count = 0 Then
            found = False
        Else
            Dim items() As Long = ArrayMarshal.ReadLongArray(buffer, count)
            value = items(0)
            found = True
        End If

        Return found
    End Function

    ''' <summary>
    ''' count is reset to 0 first, so a call that leaves the count unset reads as empty. On empty, values is
    ''' left unchanged.
    ''' </summary>
    Private Shared Function TryReadLongArray(instance As Long, rdfProperty As Long, ByRef values() As Long, ByRef count As Long) As Boolean
        Dim found As Boolean
        Dim buffer As IntPtr
        Dim items() As Long
        count = 0
        Ifc2.Engine.GetObjectTypeProperty(instance, rdfProperty, buffer, count)
        If count = 0 Then
            found = False
        Else
            ' Unlike the single-value readers, this returns every element.
            items = ArrayMarshal.ReadLongArray(buffer, count)

            values = items
            found = True
        End If

        Return found
    End Function

    ''' <summary>
    ''' Sets flag to True when GetAttribute returns a nonzero result for attribute 6, so callers
    ''' must read flag rather than the returned Boolean.
    ''' </summary>
    Private Shared Function TryReadFlag(instance As Long, ByRef state As ExportState, ByRef flag As Boolean) As Boolean
        Dim value As Long

        If ListAccessor.GetAttribute(instance, StringTable.GetString(2550), 6, value) = 0 Then
            flag = False
        Else
            flag = True
        End If

        Return False
    End Function


#End Region


#Region "Shared calls from OnAfter"

    ''' <summary>
    ''' Used as a native callback. Each call copies the next buffer of FirstGeometryItem into
    ''' destination, which must have room for count elements, and then moves the index forward, so
    ''' repeated calls hand out the buffers in order.
    ''' </summary>
    Private Shared Function CopyPrimaryBuffer(destination As IntPtr) As Long
        Dim count As Integer
        count = FirstGeometryItem.oQEhAwaaYp()(PrimaryBufferIndex).Length

        Marshal.Copy(FirstGeometryItem.oQEhAwaaYp()(PrimaryBufferIndex), 0, destination, count)
        PrimaryBufferIndex += 1

        Return count
    End Function

    ''' <summary>
    ''' Same as CopyPrimaryBuffer, but reads from RootNode, which ProcessPendingItems sets to the
    ''' current item.
    ''' </summary>
    Private Shared Function CopySecondaryBuffer(destination As IntPtr) As Long
        Dim count As Integer
        count = RootNode.oQEhAwaaYp()(SecondaryBufferIndex).Length

        Marshal.Copy(RootNode.oQEhAwaaYp()(SecondaryBufferIndex), 0, destination, count)
        SecondaryBufferIndex += 1

        Return count
    End Function

    Private Shared Sub ProcessPendingItems()
        Dim o As Long
        Dim s As DisposableResource

        Try
            ' GetConsumingEnumerable blocks until an item arrives, and the loop ends only once the
            ' collection is marked complete and empty.
            For Each x As GeometryItem In PendingGeometryQueue.GetConsumingEnumerable
                ReadNodeValue(x)

                ' RootNode and SecondaryBufferIndex are reset before the callback is passed on, so
                ' the callback reads the current item from its first buffer.
                Dim y As New ListAccessor.ThreadCallback(AddressOf CopySecondaryBuffer)
                RootNode = x
                SecondaryBufferIndex = 0

                Dim z As Boolean
                Dim ba As Boolean
                Dim bb As Boolean

                Try
                    ' The handle o is reused across items. When it is 0, a new handle and a new
                    ' DisposableResource are created, and the previous resource is finished first.
                    ' When tM8tsBlen1 returns 0 or an exception occurs, o is cleared, and the next
                    ' item creates a new handle.
                    If o = 0 Then
                        o = ListAccessor.ze7teSYHAT(y)

                        If s IsNot Nothing Then
                            FinishResource(s)
                        End If
                        s = New DisposableResource(o, SourceUnit, TargetUnit)
                        DisposableResource.FW2kUxL6JE(o, True)
                    ElseIf ListAccessor.tM8tsBlen1(o, y) = 0 Then
                        o = 0
                    End If
                Catch ex As Exception
                    o = 0
                End Try

                ' An item whose handle could not be obtained is sent nowhere.
                If o <> 0 Then
                    Dim bd As Long = s.LEjW0A2sh6
                    Dim be As Boolean = False
                    Dim xz As Boolean = False

                    If Not x.bOwhUH3lYq Then

                        ' be and xz are ByRef results used in the routing below; they stay False
                        ' when this call is skipped.
                        s.al8k6kpuap(bd,
                                         0,
                                         x,
                                         Nothing,
                         0,
                         Nothing,
                         0,
                         0,
                         0,
                         0,
                         x.GQbhgVgu4M,
                         x.sBNhKErbi9,
                                        MappedItemCache,
                                        GeometryKeyByItem,
                                        be,
                                        xz)

                        s.fUuWhym2YG(bd)
                    End If


                    Dim zz As Boolean = False
                    ' Routing rules: an item with D7uhtxBjs3 False is always sent out; otherwise
                    ' it is sent when fTMl2qOtMP and be are both set, or when it is complete and
                    ' xz is set. For example, D7uhtxBjs3 True, fTMl2qOtMP False, complete and xz
                    ' True matches the third branch.
                    If Not x.D7uhtxBjs3 Then
                        OutputItems.Add(x)
                        zz = True
                    ElseIf x.fTMl2qOtMP AndAlso be Then
                        OutputItems.Add(x)
                        zz = True
                    ElseIf IsComplete(x) AndAlso xz Then
                        OutputItems.Add(x)
                        zz = True
                    End If

                    If Not zz Then
                        Dim zMapped As Boolean = False
                        Dim zOriginal As Boolean = False

                        ' Mesh bounds are attempted only for complete items, while actor bounds
                        ' are always attempted, even when mesh bounds have already succeeded.
                        If IsComplete(x) AndAlso ComputeMeshBounds(x.eiFhjL3ne3().Model, x, ExportFlags) Then
                            zOriginal = True
                        End If

                        If ComputeActorBounds(x.eiFhjL3ne3().Model, x, IsSurfaceEnabled, ExportFlags) Then zMapped = True

                        If zMapped OrElse zOriginal Then
                            ' When both are Booleans, And gives the same result as AndAlso. For
                            ' example, QueueMappedForInput True, zMapped False and zOriginal True
                            ' sends the item to OutputItems, and when neither bound succeeds the
                            ' item is dropped.
                            If QueueMappedForInput And zMapped Then
                                InputQueue.Add(x)
                            Else
                                OutputItems.Add(x)
                            End If
                        End If

                    End If
                End If
            Next

        Catch ex As Exception

        Finally
            ' Runs whether the loop ends normally or through an exception, releasing the resource
            ' that is active last; earlier resources were finished when they were replaced.
            If s IsNot Nothing Then
                s.VQmkD6GYU1()
            End If

        End Try
    End Sub

#End Region

End Class
End Namespace
