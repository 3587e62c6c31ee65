' Reads text values from a native IFC engine and turns them into trimmed .NET strings, and caches
' engine handles and a rounding precision in shared fields. InitializeHandles must run before
' other code reads ModelHandle, the class and property handles or RoundingDigits, because it is
' the only code here that assigns them. Each reader asks the engine for a pointer, either as
' sdaiSTRING (a zero-terminated byte string decoded from a source encoding) or as sdaiUNICODE
' (UTF-16), and maps a zero pointer or blank text to String.Empty. PinObjectAddress2 keeps one
' pinned value alive in _lastPinned.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Units

Namespace CubeImport

    Partial Friend Class ClassificationWriter
        ''' <summary>
        ''' Type codes passed to the engine's get-value calls to choose how a value is handed back;
        ''' in this class only sdaiSTRING and sdaiUNICODE are passed.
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
        ''' Shared fields, so every caller sees one set of handles; a second InitializeHandles call
        ''' overwrites them. The two limit values are set once by the shared constructor.
        ''' </summary>
        Friend Shared LimitValue1, LimitValue2, ModelHandle, ClassHandle1, ClassHandle2 As Long
        Friend Shared ClassHandle3, ClassHandle4, ClassHandle5, ClassHandle6, ClassHandle7 As Long
        Friend Shared AttributeClassHandle, ObjectTypeProperty, PropertyHandle2, PropertyHandle3 As Long
        Public Shared RoundingDigits As Integer

        ''' <summary>
        ''' Copies length bytes from a native address into managed memory; destination is ByRef, so
        ''' passing bytes(0) hands over the address of the array's first element.
        ''' </summary>
        Friend Declare Ansi Sub RtlMoveMemory Lib "kernel32" (ByRef destination As Byte, ByVal source As Integer, ByVal length As Integer)

        ''' <summary>
        ''' Runs once, before the class is first used.
        ''' </summary>
        Shared Sub New()
            LimitValue1 = 2500000
            LimitValue2 = 3320000
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Verknüpft die InverseAttribute mit einer Eigenschaft im MetaSchema
        ''' </summary>
        ''' <param name="model">simplebimDoc</param>
        Friend Shared Sub AddInverseColumnsIfPresent(ByVal model As Model)
            ' Returns early when the model has no table of that name; only otherwise does
            ' Inverse.AddInverseColumns run.
            If Not model.Tables.Contains(StringResources.StringResources.GetString(4920)) Then
                Return
            End If

            Inverse.AddInverseColumns(model)
        End Sub

        ''' <summary>
        ''' ermittelt die Handles der Klassen und Eigenschaften des IfcModels und die Rundungsstellen der Längeneinheit
        ''' </summary>
        ''' <param name="engineModel">IfcModell</param>
        ''' <param name="model">Model</param>
        Friend Shared Sub InitializeHandles(ByVal engineModel As Long,
                                            ByVal model As Model)

            ' The engine's model handle is resolved first, because every lookup below is made
            ' against ModelHandle.
            IfcEngine.owlGetModel(engineModel, ModelHandle)

            ' Each class is looked up by a name taken from the string resources and passed to the
            ' engine through PinUtf8String.
            ClassHandle1 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(4958)))
            ClassHandle2 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(4990)))

            ClassHandle3 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5014)))
            ClassHandle4 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5030)))
            ClassHandle5 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5074)))
            ClassHandle6 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5122)))
            ClassHandle7 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetClassByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5156)))
            ' This handle comes from sdaiGetEntity, not from GetClassByName as the class handles
            ' above do.
            AttributeClassHandle = IfcEngine.sdaiGetEntity(ModelHandle, PinUtf8String(StringResources.StringResources.GetString(5192)))

            ' The three property handles are looked up the same way as the classes, by resource
            ' name against ModelHandle.
            ObjectTypeProperty = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetPropertyByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5208)))
            PropertyHandle2 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetPropertyByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5224)))
            PropertyHandle3 = Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.GetPropertyByName(ModelHandle,
                PinUtf8String(StringResources.StringResources.GetString(5242)))

            ' Digits are picked from the reference geometry's length unit. For example, 3 digits
            ' in metres rounds to 0.001 m and 1 digit in millimetres to 0.1 mm, so both resolve to
            ' a tenth of a millimetre or finer.
            If model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Metre Then
                RoundingDigits = 3 'METER
            ElseIf model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Millimetre Then
                RoundingDigits = 1 'MILIMETER
            ElseIf model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Foot Then
                RoundingDigits = 0
            ElseIf model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Decimeter Then
                RoundingDigits = 3
            ElseIf model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Centimetre Then
                RoundingDigits = 2
            ElseIf model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Inch Then
                RoundingDigits = 1
            Else
                ' Any unit not listed above falls back to 3 digits.
                RoundingDigits = 3
            End If
        End Sub


        ''' <summary>
        ''' liest ein Attribut über seinen Namen als Text
        ''' </summary>
        ''' <param name="instance"></param>
        ''' <param name="attributeName"></param>
        ''' <param name="encoded"></param>
        ''' <returns></returns>
        Friend Shared Function ReadNamedAttribute(instance As Long, attributeName As String,
                                                  encoded As Boolean) As String
            ' Receives the pointer the engine writes for the attribute.
            Dim value As Long

            If encoded Then
                ' A zero result means the attribute holds no value. With sdaiSTRING the value
                ' is read as a zero-terminated byte string in the source encoding. With
                ' sdaiUNICODE the value is read as a UTF-16 pointer.
                If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiSTRING, value) = 0 Then
                    Return String.Empty
                End If
                ' The pointer is decoded from the source encoding, then trimmed, so
                ' whitespace-only text also comes back as String.Empty.
                Return TrimOrEmpty(ReadEncodedString(value))
            Else
                ' Same check as above, but the attribute is requested as a UTF-16 pointer.
                If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiUNICODE, value) = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(UnicodePointerToString(value))
            End If
        End Function

        ''' <summary>
        ''' liest ein Attribut über sein Handle als Text
        ''' </summary>
        ''' <param name="instance"></param>
        ''' <param name="attribute"></param>
        ''' <param name="encoded"></param>
        ''' <returns></returns>
        Friend Shared Function ReadAttribute(instance As Long, attribute As Long,
                                             encoded As Boolean) As String
            ' Same steps as ReadNamedAttribute, except the attribute is identified by its handle
            ' and read with sdaiGetAttr.
            Dim value As Long

            If encoded Then
                If IfcEngine.sdaiGetAttr(instance, attribute, sdaiSTRING, value) = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(ReadEncodedString(value))
            Else
                If IfcEngine.sdaiGetAttr(instance, attribute, sdaiUNICODE, value) = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(UnicodePointerToString(value))
            End If
        End Function

        ''' <summary>
        ''' translate ifcEngine SdaiString to .Net String
        ''' </summary>
        ''' <param name="pointer">SdaiString</param>
        ''' <returns>clean String</returns>
        Friend Shared Function PointerToText(pointer As Long, encoded As Boolean) As String
            ' A zero pointer gives String.Empty; a non-zero pointer is decoded and trimmed in the
            ' same way as the attribute readers.
            If pointer = 0 Then
                Return String.Empty
            End If
            If encoded Then
                Return TrimOrEmpty(ReadEncodedString(pointer))
            Else
                Return TrimOrEmpty(UnicodePointerToString(pointer))
            End If
        End Function

        ''' <summary>
        ''' The return value of sdaiGetADBValue is not checked; a zero pointer written into value is
        ''' the only test for a missing text.
        ''' </summary>
        Friend Shared Function ReadAdbText(adb As Long, encoded As Boolean) As String
            Dim value As Long

            If encoded Then
                Call IfcEngine.sdaiGetADBValue(adb, sdaiSTRING, value)
                If value = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(ReadEncodedString(value))
            Else
                Call IfcEngine.sdaiGetADBValue(adb, sdaiUNICODE, value)
                If value = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(UnicodePointerToString(value))
            End If
        End Function

        ''' <summary>
        ''' Follows exactly the steps of ReadAdbText, so both return the same text for the same ADB
        ''' and flag.
        ''' </summary>
        Friend Shared Function ReadAdbValueText(adb As Long, encoded As Boolean) As String
            Dim value As Long

            If encoded Then
                Call IfcEngine.sdaiGetADBValue(adb, sdaiSTRING, value)
                If value = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(ReadEncodedString(value))
            Else
                Call IfcEngine.sdaiGetADBValue(adb, sdaiUNICODE, value)
                If value = 0 Then
                    Return String.Empty
                End If
                Return TrimOrEmpty(UnicodePointerToString(value))
            End If
        End Function

        ''' <summary>
        ''' C Strings werden bis zum abschließenden Null-Byte gelesen und aus der Quellkodierung nach Unicode konvertiert.
        ''' </summary>
        ''' <param name="pointer"></param>
        ''' <returns></returns>
        Private Shared Function ReadEncodedString(pointer As Long) As String
            Dim length As Integer
            Dim result As String
            Dim sourceEncoding As Encoding
            Dim targetEncoding As Encoding
            ' The source encoding name comes from the string resources, and the target is UTF-16.
            sourceEncoding = Encoding.GetEncoding(StringResources.StringResources.GetString(5264))
            targetEncoding = Encoding.Unicode
            length = 0
            If pointer = 0 Then
                Return String.Empty
            End If
            ' Scans byte by byte up to the zero terminator; two non-zero bytes followed by a zero
            ' give length 2, and the terminator is never copied.
            While Marshal.ReadByte(New IntPtr(pointer + length)) <> 0
                length += 1
            End While
            If length = 0 Then Return String.Empty
            ' VB array bounds are inclusive, so upper bound length-1 gives exactly length bytes.
            Dim bytes(length - 1) As Byte
            Dim handle As GCHandle
            ' The array is pinned so that it stays at a fixed address while native code copies
            ' bytes into it.
            handle = GCHandle.Alloc(bytes, GCHandleType.Pinned)
            RtlMoveMemory(bytes(0), CInt(pointer), length)
            ' Encoding.Convert turns the source-encoded bytes into UTF-16 bytes, and the UTF-16
            ' decoder then builds the string.
            result = targetEncoding.GetString(Encoding.Convert(sourceEncoding, targetEncoding, bytes))
            ' Releases the pin once the string has been built from the bytes.
            handle.Free()

            Return result
        End Function

        ''' <summary>
        ''' Returns Nothing for a zero pointer; the readers in this class pass the result through
        ''' TrimOrEmpty, which turns Nothing into String.Empty.
        ''' </summary>
        Friend Shared Function UnicodePointerToString(pointer As Long) As String
            If pointer <> 0 Then
                Return Marshal.PtrToStringUni(New IntPtr(pointer))
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads a zero-terminated string in the system's ANSI code page; a zero pointer gives
        ''' Nothing.
        ''' </summary>
        Friend Shared Function AnsiPointerToString(pointer As Long) As String
            If pointer <> 0 Then
                Return Marshal.PtrToStringAnsi(New IntPtr(pointer))
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' alias of AnsiPointerToString
        ''' </summary>
        ''' <param name="pointer">sdaiString longPointer to a C Format String</param>
        ''' <returns>.Net String </returns>
        Friend Shared Function ReadAnsiPointer(pointer As Long) As String
            ' Has the same result as AnsiPointerToString for every pointer.
            Return AnsiPointerToString(pointer)
        End Function

        ''' <summary>
        ''' entfernt die Leerzeichen am Anfang und Ende eines Strings
        ''' </summary>
        ''' <param name="text">String</param>
        ''' <returns>getrimmter String oder String.Empty</returns>
        Private Shared Function TrimOrEmpty(text As String) As String
            ' Null, empty and whitespace-only input all give String.Empty, so callers never
            ' receive Nothing from it.
            If String.IsNullOrWhiteSpace(text) Then
                Return String.Empty
            Else
                Return text.Trim()
            End If
        End Function

        ''' <summary>
        ''' To get the address of an object that is a distinct variable, this function may be used instead of MarshalReadIntPtr.
        ''' </summary>
        ''' <param name="value">distinct variable to get address</param>
        ''' <returns>address of distinct variable as lngPointer</returns>
        ''' <summary>The value pinned by the last PinObjectAddress2 call; it stays pinned until the next call, so the native call that reads the address finds it.</summary>
        Private Shared _lastPinned As GCHandle

        ''' <summary>
        ''' Pins the value and returns its address as a Long. Only one value is pinned at a time:
        ''' each call frees the previous pin, so an address must be used before the next call.
        ''' </summary>
        Friend Shared Function PinObjectAddress2(ByVal value As Object) As Long
            Dim handle As GCHandle
            Dim address As IntPtr
            Dim result As Long
            Select Case True
                Case TypeOf value Is Integer
                    ' A boxed Integer is widened to Int64, so the pinned value a caller gets the
                    ' address of is eight bytes wide.
                    value = Convert.ToInt64(value)
            End Select
            handle = GCHandle.Alloc(value, GCHandleType.Pinned)
            address = handle.AddrOfPinnedObject
            result = address.ToInt64
            ' The old handle is freed only after the new value has been pinned, and the new handle
            ' is then kept in _lastPinned so its value stays alive until the next call.
            If _lastPinned.IsAllocated Then _lastPinned.Free()
            _lastPinned = handle
            Return result
        End Function

    End Class
End Namespace
