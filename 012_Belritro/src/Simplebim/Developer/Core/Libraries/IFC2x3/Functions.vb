Namespace Simplebim.Developer.Core.Libraries.IFC2x3
    ''' <summary>
    ''' The IFC GlobalId form of a Guid: its 128 bits, most significant first, written as 22
    ''' base-64 digits of the IFC alphabet (the first digit holds the top 2 bits). The importer
    ''' makes new GlobalIds and row keys with it.
    ''' </summary>
    Public Class Functions

        Private Const IFC_GUID_DIGITS As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_$"

        Public Shared Function GetIfcGuid(ByVal value As Guid) As String
            Dim bytes As Byte() = value.ToByteArray()
            ' ToByteArray stores the first three fields least significant byte first.
            Array.Reverse(bytes, 0, 4)
            Array.Reverse(bytes, 4, 2)
            Array.Reverse(bytes, 6, 2)
            Dim result As New System.Text.StringBuilder(22)
            AppendIfcGuidDigits(result, bytes(0), 2)
            For i As Integer = 1 To 13 Step 3
                AppendIfcGuidDigits(result, (CInt(bytes(i)) << 16) Or (CInt(bytes(i + 1)) << 8) Or bytes(i + 2), 4)
            Next
            Return result.ToString()
        End Function

        Private Shared Sub AppendIfcGuidDigits(ByVal result As System.Text.StringBuilder, ByVal number As Integer, ByVal count As Integer)
            For shift As Integer = 6 * (count - 1) To 0 Step -6
                result.Append(IFC_GUID_DIGITS((number >> shift) And 63))
            Next
        End Sub

    End Class
End Namespace
