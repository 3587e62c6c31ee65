' Holds two separate pieces. The first is a point type marked obsolete with the error flag, so any
' code that uses it fails to compile. The second is a shared-only helper class that calls the
' IfcEngine library to read header items, attributes, aggregates and ADB values from a loaded
' model, and turns the native pointers it gets back into managed strings and arrays. Text reads
' branch on getString: True asks the engine for sdaiSTRING and decodes the bytes as Windows-1252
' in ReadEncodedString, and False asks for sdaiUNICODE and reads UTF-16. The attribute and value
' readers all pass their result through SanitizeTextValue, and the helpers keep no state between
' calls.
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex


Namespace Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

    ''' <summary>
    ''' The True argument makes every reference to this class a compile error rather than a warning,
    ''' so it can only be kept, not used.
    ''' </summary>
    <Obsolete("This class is obsolete, use Belritro.simplebim.Developer.Core.DataCube.Geometry.Point3DDouble instead", True)>
    Public Class BelritroPointDouble
        Implements IEquatable(Of BelritroPointDouble)

        Public Property x As Double
        Public Property y As Double
        Public Property z As Double

        Private _dimension As Int64
        Public ReadOnly Property Dimension As Int64
            Get
                Return _dimension
            End Get
        End Property

        ''' <summary>
        ''' Combines the three coordinates with XOR, so points that Equals treats as equal always
        ''' hash alike; points whose coordinates are swapped, such as (1,2,3) and (2,1,3), also
        ''' share a hash but stay unequal.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return x.GetHashCode() Xor y.GetHashCode() Xor z.GetHashCode()
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If Not (TypeOf (obj) Is BelritroPointDouble) Then Return False
            Return Equals(DirectCast(obj, BelritroPointDouble))
        End Function

        ''' <summary>
        ''' Dimension is compared before the coordinates, so two points at the same x, y, z with
        ''' different dimensions are unequal.
        ''' </summary>
        Public Overloads Function Equals(other As BelritroPointDouble) As Boolean Implements IEquatable(Of BelritroPointDouble).Equals
            If Me.Dimension <> other.Dimension Then Return False
            Return Me.x = other.x AndAlso Me.y = other.y AndAlso Me.z = other.z
        End Function

    End Class

End Namespace

Namespace IfcInterop
    Friend Class IfcEngineInterop
        ''' <summary>
        ''' These codes are passed to the engine as the requested value type, which decides how it
        ''' fills the output argument.
        ''' </summary>
        Private Const sdaiADB As Int64 = 1
        Private Const sdaiAGGR As Int64 = 2
        Private Const sdaiBINARY As Int64 = 3
        Private Const sdaiBOOLEAN As Int64 = 4
        Private Const sdaiENUM As Int64 = 5
        Private Const sdaiINSTANCE As Int64 = 6
        Private Const sdaiINTEGER As Int64 = 7
        Private Const sdaiLOGICAL As Int64 = 8
        Private Const sdaiREAL As Int64 = 9
        Private Const sdaiSTRING As Int64 = 10
        Private Const sdaiUNICODE As Int64 = 11

        ''' <summary>
        ''' Copies Length bytes from the native address in source into managed memory, starting at
        ''' the element passed ByRef as dest.
        ''' </summary>
        Friend Declare Sub RtlMoveMemory Lib "kernel32" (ByRef dest As Byte, ByVal source As Int32, ByVal Length As Integer)

        Private Sub New()
        End Sub

        Friend Shared Sub FreeMemory(iModel64 As Int64)
            IfcEngine.cleanMemory(iModel64, 0)
        End Sub

        ''' <summary>
        ''' Returns False and leaves value untouched when the engine gives back a null pointer; the
        ''' returned text is not trimmed.
        ''' </summary>
        Friend Shared Function GetHeaderItem(iModel64 As Int64, iHeaderItemIndex As Int64, iHeaderItemSubIndex As Int64, ByRef value As String) As Boolean

            Dim lpASdaiInst As Long

            IfcEngine.GetSPFFHeaderItem(iModel64, iHeaderItemIndex, iHeaderItemSubIndex, sdaiUNICODE, lpASdaiInst)
            If Not (lpASdaiInst <> 0) Then GetHeaderItem = False : Exit Function
            value = PointerToUnicodeString(lpASdaiInst)
            GetHeaderItem = True
        End Function

        ''' <summary>
        ''' Always returns a three-element array, even when the attribute lookup fails, in which
        ''' case all three are 0. At most three members are read, so a 2D point with members (4, 5)
        ''' comes back as (4, 5, 0), and any members past the third are ignored.
        ''' </summary>
        Friend Shared Function GetDoubleAggregate(iInst As Int64, iAttrName As String) As Double()
            Dim lpASdaiAggr As Int64 = 0
            Dim point As Double() = Nothing

            ReDim point(2)
            lpASdaiAggr = 0
            If IfcEngine.sdaiGetAttrBN(iInst, iAttrName, sdaiAGGR, lpASdaiAggr) = 0 Then Return point

            Dim count As Int64 = 0
            count = IfcEngine.sdaiGetMemberCount(lpASdaiAggr)

            Dim currentPointIndex As Int32 = 0

            While currentPointIndex < count AndAlso currentPointIndex < point.Length

                Dim doubleValue As Double = 0

                IfcEngine.engiGetAggrElement(lpASdaiAggr, currentPointIndex, sdaiREAL, doubleValue)
                point(currentPointIndex) = doubleValue

                currentPointIndex += 1
            End While

            Return point

        End Function

        ''' <summary>
        ''' Returns Nothing for a null pointer; otherwise it returns an 11-element array (indices 0
        ''' to 10). It copies min(count, 11) values, so a count of 3 fills indices 0 to 2 and leaves
        ''' the rest 0, and a negative count copies nothing.
        ''' </summary>
        Friend Shared Function CopyLongArray(pointer As IntPtr, nbrElementInArray As Int64) As Int64()
            Dim retArray As Int64()

            If pointer = IntPtr.Zero Then 'check that the array is not null
                Return Nothing
            End If

            ReDim retArray(10)
            Dim copyCount As Integer = CInt(Math.Max(0L, Math.Min(nbrElementInArray, CLng(retArray.Length))))
            Marshal.Copy(pointer, retArray, 0, copyCount)

            Return retArray
        End Function

        ''' <summary>
        ''' Reads a null-terminated single-byte string from native memory and converts it from
        ''' Windows-1252 to a .NET string. A zero pointer or an empty string gives String.Empty, and
        ''' any exception reports a warning and returns "[Unknown]" so one bad value does not stop
        ''' the import.
        ''' </summary>
        Friend Shared Function ReadEncodedString(value As Int64) As String
            Try

                Dim fromEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Windows-1252")
                Dim toEncoding As System.Text.Encoding = System.Text.Encoding.Unicode
                Dim byteCount As Integer = 0

                If value = 0 Then
                    ReadEncodedString = String.Empty : Exit Function
                End If

                ' find the end of the string (the first null character)
                While ReadByteAt(CType(value + byteCount, IntPtr)) <> 0 : byteCount += 1 : End While

                If byteCount = 0 Then
                    ReadEncodedString = String.Empty : Exit Function
                End If

                ' Sized to the counted bytes, so the terminating null is not copied.
                Dim ansiByteArray As Byte() = New Byte(byteCount - 1) {}
                Dim ansiGcHandle As GCHandle = GCHandle.Alloc(ansiByteArray, GCHandleType.Pinned)

                ' convert from ANSI encoding to Unicode encoding
                RtlMoveMemory(ansiByteArray(0), CInt(value), byteCount)
                ' The bytes are converted to UTF-16 and then decoded as UTF-16, which turns
                ' Windows-1252 characters such as accented letters into the right characters.
                Dim u8 As String = toEncoding.GetString(System.Text.Encoding.Convert(fromEncoding, toEncoding, ansiByteArray))
                'Free the GCHandleObject
                ansiGcHandle.Free()
                ReadEncodedString = u8
            Catch ex As Exception
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Wide string conversion failed.")
                Return "[Unknown]"
            End Try

        End Function

        ''' <summary>
        ''' When the engine reports failure, the result stays String.Empty; a Nothing from
        ''' PointerToUnicodeString is also turned into String.Empty by the final sanitize step.
        ''' </summary>
        Friend Shared Function GetNamedAttribute(inst As Int64, AttributeName As String, getString As Boolean) As String
            Dim retVal As Int64 = 0
            GetNamedAttribute = String.Empty
            retVal = 0
            If (getString = True) Then
                If IfcEngine.sdaiGetAttrBN(inst, AttributeName, sdaiSTRING, retVal) <> 0 Then GetNamedAttribute = ReadEncodedString(retVal)
            Else
                If IfcEngine.sdaiGetAttrBN(inst, AttributeName, sdaiUNICODE, retVal) <> 0 Then GetNamedAttribute = PointerToUnicodeString(retVal)
            End If
            GetNamedAttribute = SanitizeTextValue(GetNamedAttribute)
        End Function

        ''' <summary>
        ''' Same as GetNamedAttribute, but the attribute is chosen by the engine's attribute handle
        ''' instead of by name.
        ''' </summary>
        Friend Shared Function GetAttributeByHandle(inst As Int64, attributeIndex As Int64, getString As Boolean) As String

            Dim retVal As Int64 = 0
            GetAttributeByHandle = String.Empty
            retVal = 0
            If (getString = True) Then
                If IfcEngine.sdaiGetAttr(inst, attributeIndex, sdaiSTRING, retVal) <> 0 Then GetAttributeByHandle = ReadEncodedString(retVal)
            Else
                If IfcEngine.sdaiGetAttr(inst, attributeIndex, sdaiUNICODE, retVal) <> 0 Then GetAttributeByHandle = PointerToUnicodeString(retVal)
            End If
            GetAttributeByHandle = SanitizeTextValue(GetAttributeByHandle)

        End Function

        ''' <summary>
        ''' Only a positive pointer is read; zero or negative values give String.Empty.
        ''' </summary>
        Friend Shared Function ReadStringValue(strPtr As Int64, getString As Boolean) As String
            Dim returnedString As String = String.Empty

            If strPtr > 0 Then
                If (getString = True) Then
                    returnedString = ReadEncodedString(strPtr)
                Else
                    returnedString = PointerToUnicodeString(strPtr)
                End If
            End If

            Return SanitizeTextValue(returnedString)
        End Function

        ''' <summary>
        ''' The value is taken from an ADB, the engine's typed value container; a null result
        ''' pointer gives String.Empty for either encoding.
        ''' </summary>
        Friend Shared Function ReadAdbString(adbValue As Int64, getString As Boolean) As String
            Dim retVal As Int64 = 0

            If (getString = True) Then
                IfcEngine.sdaiGetADBValue(adbValue, sdaiSTRING, retVal)
                If retVal = 0 Then Return String.Empty
                Return SanitizeTextValue(ReadEncodedString(retVal))
            End If

            IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, retVal)
            If retVal = 0 Then Return String.Empty
            Return SanitizeTextValue(PointerToUnicodeString(retVal))
        End Function

        ''' <summary>
        ''' Gives the same results as ReadAdbString; the Unicode branch goes through
        ''' PointerToStringObject and casts the object back to String.
        ''' </summary>
        Friend Shared Function ReadAdbTextValue(adbValue As Int64, getString As Boolean) As String
            Dim retVal As Int64 = 0

            If (getString = True) Then
                IfcEngine.sdaiGetADBValue(adbValue, sdaiSTRING, retVal)
                If retVal = 0 Then Return String.Empty
                Return SanitizeTextValue(ReadEncodedString(retVal))
            End If

            IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, retVal)
            If retVal = 0 Then Return String.Empty
            Return SanitizeTextValue(DirectCast(PointerToStringObject(retVal), String))
        End Function

        ''' <summary>
        ''' Returns Nothing, not String.Empty, for a zero pointer, so direct callers must handle
        ''' Nothing.
        ''' </summary>
        Friend Shared Function PointerToUnicodeString(value As Int64) As String
            If value = 0 Then
                Return Nothing
            Else
                Return Marshal.PtrToStringUni(CType(value, IntPtr))
            End If
        End Function

        Friend Shared Function PointerToAnsiString(value As Int64) As String
            If value = 0 Then
                Return Nothing
            Else
                Return Marshal.PtrToStringAnsi(CType(value, IntPtr))
            End If
        End Function

        ''' <summary>
        ''' Null, empty or whitespace-only input becomes String.Empty; anything else is trimmed, so
        ''' "  Wall  " becomes "Wall".
        ''' </summary>
        Private Shared Function SanitizeTextValue(inputString As String) As String
            If String.IsNullOrWhiteSpace(inputString) Then Return String.Empty
            Return inputString.Trim()
        End Function

        Friend Shared Function ReadByteAt(source As IntPtr) As Byte
            Return Marshal.ReadByte(source)
        End Function

        Friend Shared Function PointerToStringObject(value As Int64) As Object
            Return PointerToUnicodeString(value)
        End Function
    End Class
End Namespace
