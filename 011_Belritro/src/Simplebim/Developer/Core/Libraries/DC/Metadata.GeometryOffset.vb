' Part 011: the geometry offset helpers of MetadataKeys.cs (decompiled C# in this VB part, listed under
' Repeats) in Visual Basic, on the DC.Metadata class that parts 015 and 025 call them through
' (DC.Metadata.SetGeometry3DOffsetValue). Offsets are written with "F8" (the C# copy's "N8" added
' group separators, so values of 1000 or more did not read back).
Imports System.Globalization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class Metadata

    Public Const KEY_GEOMETRY3D_OFFSET As String = "GEOMETRY3D_OFFSET"

    ''' <summary>
    ''' Writes the offset as text in the form "x , y , z" with eight decimals in invariant culture,
    ''' and does nothing when items is Nothing.
    ''' </summary>
    Public Shared Sub SetGeometry3DOffsetValue(items As MetadataCollection, value As Vector3)
        If items IsNot Nothing Then
            items.SetItem(KEY_GEOMETRY3D_OFFSET, String.Format("{0} , {1} , {2}", value.mX.ToString("F8", CultureInfo.InvariantCulture), value.mY.ToString("F8", CultureInfo.InvariantCulture), value.mZ.ToString("F8", CultureInfo.InvariantCulture)))
        End If
    End Sub

    ''' <summary>
    ''' Returns True and overwrites value only when all three parts parse. On any failure value is
    ''' left as passed in, and failures after the key is found are reported.
    ''' </summary>
    Public Shared Function TryGetGeometry3DOffsetValue(items As MetadataCollection, ByRef value As Vector3) As Boolean
        Try
            If items Is Nothing Then Return False
            Dim text As String = String.Empty
            If Not items.TryGetValue(KEY_GEOMETRY3D_OFFSET, text) Then Return False
            ' Fewer than three parts make the index throw, which the Catch reports; extra parts
            ' are ignored.
            Dim parts As String() = text.Split(","c)
            Dim x As Double, y As Double, z As Double
            If Not Application.TryGetDoubleFromString(parts(0), x) OrElse Not Application.TryGetDoubleFromString(parts(1), y) OrElse Not Application.TryGetDoubleFromString(parts(2), z) Then
                Application.ReportError(String.Format("WrongFormat in GeometryOffsetMapping in textfile ""{0}"". ", text))
                Return False
            End If
            value = New Vector3(x, y, z)
            Return True
        Catch ex As Exception
            ' The message of the exception is reported instead of the stored text.
            Application.ReportError(String.Format("WrongFormat in GeometryOffsetMapping in textfile ""{0}"". ", ex.Message))
            Return False
        End Try
    End Function

End Class

End Namespace
