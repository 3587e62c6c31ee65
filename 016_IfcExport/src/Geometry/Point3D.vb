Imports RowGroupModel

Namespace Geometry

''' <summary>
''' Vertex
''' </summary>
Friend Class Point3D

    Friend Property X As Double

    Friend Property Y As Double

    Friend Property Z As Double

    Friend ReadOnly Property Revision As Long


    Friend Sub New(ByVal _x As Double, ByVal _y As Double, ByVal _z As Double)

        Revision = 3


        X = _x
        Y = _y
        Z = _z

    End Sub


    ''' <summary>
    ''' A point of two coordinates (WriteMeasureRow, WriteDoubleRow). Revision 2 keeps it apart from
    ''' the three-coordinate point (x, y, 0), which is written as another instance.
    ''' </summary>
    Friend Sub New(ByVal _x As Double, ByVal _y As Double)

        Revision = 2

        X = _x
        Y = _y

    End Sub

    Public Overrides Function GetHashCode() As Integer

        ' XOR ignores coordinate order, so (1,2,3) and (3,2,1) share a hash; Equals still tells
        ' them apart.
        Return X.GetHashCode() Xor Y.GetHashCode() Xor Z.GetHashCode()

    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' Also rejects Nothing.
        If TypeOf obj Is Point3D = False Then
            Return False
        End If

        Dim v As Point3D = DirectCast(obj, Point3D)

        ' Points match only when Revision also agrees.
        If v.Revision = Revision Then

            If v.X = X AndAlso v.Y = Y AndAlso v.Z = Z Then
                Return True
            End If

        End If

        Return False

    End Function

End Class

End Namespace
