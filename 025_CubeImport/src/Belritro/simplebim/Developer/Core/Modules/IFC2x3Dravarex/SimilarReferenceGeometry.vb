' Compares reference geometry by a stored 64-bit hash and a numeric signature. Equals first
' rejects objects whose long hashes differ, then compares the first six signature values exactly.
' GetHashCode folds the 64-bit hash field into an Int32 for use in hashed collections.
Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Public Class SimilarReferenceGeometry

    ''' <summary>
    ''' Equals reads indexes 0 to 5, so both objects need at least six values here; any values
    ''' beyond those are not compared.
    ''' </summary>
    Dim geomSignature As Double()
    Dim hash As Int64
    Dim longHash As Int64

    Function GetLongHashCode() As Int64
        Return longHash
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return hash.GetHashCode
    End Function
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not (TypeOf obj Is SimilarReferenceGeometry) Then
            Return False
        End If
        ' The cheap long-hash check runs before any signature element is read.
        If longHash <> DirectCast(obj, SimilarReferenceGeometry).GetLongHashCode Then
            Return False
        End If
        If geomSignature(0) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(0) Then
            If geomSignature(1) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(1) Then
                If geomSignature(2) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(2) Then
                    If geomSignature(3) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(3) Then
                        If geomSignature(4) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(4) Then
                            If geomSignature(5) = DirectCast(obj, SimilarReferenceGeometry).geomSignature(5) Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
End Class
End Namespace
