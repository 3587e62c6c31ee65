' Holds a point of three double coordinates with value equality: two points are equal when their
' Dimension and all three coordinates match exactly, and the hash combines the coordinates. The
' Obsolete attribute has its error flag set, so any use of this class fails to compile.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry

Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex

    ''' <summary>
    ''' This class is obsolete, use Belritro.Simplebim.Developer.Core.DataCube.Geometry.Point3DDouble instead
    ''' </summary>
    <Obsolete("This class is obsolete, use Belritro.Simplebim.Developer.Core.DataCube.Geometry.Point3DDouble instead", True)>
    Public Class BelritroPointDouble
        Implements IEquatable(Of BelritroPointDouble)

        Public Property x As Double
        Public Property y As Double
        Public Property z As Double

        Public ReadOnly Property Dimension As Long

        Public Overrides Function GetHashCode() As Integer
            ' The three coordinate hashes are XORed, so equal points always hash alike, but
            ' permuted coordinates such as (1,2,3) and (3,2,1) also give the same hash.
            Return x.GetHashCode Xor y.GetHashCode Xor z.GetHashCode
        End Function

        Public Overloads Function Equals(obj As Object) As Boolean

            If obj Is Nothing Then
                Return False
            End If

            If TypeOf obj Is BelritroPointDouble Then
                Return Equals(DirectCast(obj, BelritroPointDouble))
            End If

            Return False
        End Function

        Public Overloads Function Equals(other As BelritroPointDouble) As Boolean Implements IEquatable(Of BelritroPointDouble).Equals
            If Dimension = other.Dimension Then
                ' Coordinates are compared with =, so 0.0 and -0.0 count as equal, while a NaN
                ' coordinate never matches, not even itself.
                If other.x = x AndAlso other.y = y AndAlso other.z = z Then

                    Return True

                End If
            End If

            Return False
        End Function

    End Class

End Namespace
