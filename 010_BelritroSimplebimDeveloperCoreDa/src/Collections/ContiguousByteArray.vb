Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.IO

Namespace Collections
    ''' <summary>
    ''' Orders by length first and then byte by byte, so a shorter array always sorts first. For
    ''' example, {9} sorts before {0, 0}.
    ''' </summary>
    Partial Public Class ContiguousByteArray
        Implements IComparable(Of ContiguousByteArray)
        Public Function CompareTo(other As ContiguousByteArray) As Integer Implements IComparable(Of ContiguousByteArray).CompareTo
            Dim result As Integer = byteArray.Length.CompareTo(other.byteArray.Length)
            If result <> 0 Then
                Return result
            End If
            For i As Integer = 0 To byteArray.Length - 1
                result = byteArray(i).CompareTo(other.byteArray(i))
                If result <> 0 Then
                    Return result
                End If
            Next
            Return 0
        End Function

    End Class
End Namespace
