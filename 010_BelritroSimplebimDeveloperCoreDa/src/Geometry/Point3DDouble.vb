' Represents a point with double coordinates that records whether it was built as a 2D or a 3D
' point. Points compare equal only when both the dimension and all three coordinates match. The
' two-argument constructor stores Z as 0 and Dimension as 2, so Equals treats (1, 2) and (1, 2, 0)
' as different points even though their coordinates are the same.
Namespace Geometry

    <System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
    Public Class Point3DDouble
        Implements IEquatable(Of Point3DDouble)

        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public ReadOnly Property Dimension As Long

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
            Me._Dimension = 3
        End Sub

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
            Me.Z = 0
            Me._Dimension = 2
        End Sub

        Public Overrides Function GetHashCode() As Integer
            ' The XOR of the coordinate hashes leaves Dimension out, but equal points still get
            ' equal hashes because Equals also requires equal X, Y and Z.
            Return X.GetHashCode Xor Y.GetHashCode Xor Z.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is Point3DDouble Then
                Return False
            End If

            Return Equals(CType(obj, Point3DDouble))
        End Function

        Public Overloads Function Equals(other As Point3DDouble) As Boolean Implements IEquatable(Of Point3DDouble).Equals
            If Me.Dimension = other.Dimension Then
                If Me.X = other.X Then
                    If Me.Y = other.Y Then
                        If Me.Z = other.Z Then
                            Return True
                        End If
                    End If
                End If
            End If

            Return False
        End Function

    End Class
End Namespace
