' Written for part 010 from ActorHelper's calls: the names of the geometry kernel's classes and
' properties the pieces look up (GetClassByName/GetPropertyByName), and the small helpers the pieces
' call around the kernel. None of them is in the repository. A name is the text of its own identifier;
' a numbered lookup (GetString) is a hidden string and gives the project's GUID-shaped stand-in.
Namespace DataModel.Helpers

    ''' <summary>
    ''' Each constant's value is the literal name text. VB identifiers cannot start with a digit, so
    ''' these carry a leading underscore. The _11 to _43 values keep that underscore, while the
    ''' 3DTranformations value drops it.
    ''' </summary>
    Friend NotInheritable Class GeometryRepresentation
        Friend Const Box As String = "Box"
        Friend Const Height As String = "height"
        Friend Const Length As String = "length"
        Friend Const Width As String = "width"
        Friend Const Transformation As String = "Transformation"
        ''' <summary>
        ''' The brackets let the keyword Object serve as an identifier. The value itself is
        ''' lowercase "object".
        ''' </summary>
        Friend Const [Object] As String = "object"
        Friend Const BoundedBrepBody As String = "BoundedBrepBody"
        Friend Const ClippedBoundaryBody As String = "ClippedBoundaryBody"
        Friend Const PlanePrev As String = "PlanePrev"
        Friend Const planes As String = "planes"
        Friend Const planeConst As String = "planeConst"
        Friend Const planeVectorX As String = "planeVectorX"
        Friend Const planeVectorY As String = "planeVectorY"
        Friend Const planeVectorZ As String = "planeVectorZ"
        Friend Const angle As String = "angle"
        Friend Const pivotPointX As String = "pivotPointX"
        Friend Const pivotPointY As String = "pivotPointY"
        Friend Const pivotPointZ As String = "pivotPointZ"
        Friend Const float3DOffsetX As String = "float3DOffsetX"
        Friend Const float3DVectorX As String = "float3DVectorX"
        Friend Const float3DVectorY As String = "float3DVectorY"
        Friend Const float3DVectorZ As String = "float3DVectorZ"
        Friend Const float3DTransformation As String = "float3DTransformation"
        Friend Const _3DTranformations As String = "3DTranformations"
        ''' <summary>
        ''' Twelve entries cover four rows of three columns, from _11 to _43. There is no
        ''' fourth-column entry.
        ''' </summary>
        Friend Const _11 As String = "_11"
        Friend Const _12 As String = "_12"
        Friend Const _13 As String = "_13"
        Friend Const _21 As String = "_21"
        Friend Const _22 As String = "_22"
        Friend Const _23 As String = "_23"
        Friend Const _31 As String = "_31"
        Friend Const _32 As String = "_32"
        Friend Const _33 As String = "_33"
        Friend Const _41 As String = "_41"
        Friend Const _42 As String = "_42"
        Friend Const _43 As String = "_43"
    End Class

    ''' <summary>
    ''' Class names are passed as plain text. A changed value points a lookup at a different class.
    ''' </summary>
    Friend NotInheritable Class ClassNames
        Friend Const BOUNDARY_REPRESENTATION3D As String = "BoundaryRepresentation3D"
        Friend Const BOUNDARY_REPRESENTATION_COLLECTION3D As String = "BoundaryRepresentationCollection3D"
        Friend Const BOUNDING_BOX3D As String = "BoundingBox3D"
        Friend Const MATRIX4 As String = "Matrix4"
    End Class

    Friend NotInheritable Class DataPropertyNames
        Friend Const g3do_faces As String = "g3do_faces"
        Friend Const g3do_vertices As String = "g3do_vertices"
    End Class

    Friend NotInheritable Class BoundaryRepresentation3D_properties
        Friend Const g3do_boundingBox As String = "g3do_boundingBox"
        Friend Const g3do_matrix4 As String = "g3do_matrix4"
    End Class

    Friend NotInheritable Class BoundaryRepresentationCollection3D_properties
        Friend Const g3do_boundaryRepresentationPart As String = "g3do_boundaryRepresentationPart"
    End Class

    ''' <summary>
    ''' Unlike the _11 to _43 names, these twelve entries cover three rows of four columns. Element
    ''' 14, 24 and 34 exist here, but there is no fourth row.
    ''' </summary>
    Friend NotInheritable Class Matrix4_properties
        Friend Const element11 As String = "element11"
        Friend Const element12 As String = "element12"
        Friend Const element13 As String = "element13"
        Friend Const element14 As String = "element14"
        Friend Const element21 As String = "element21"
        Friend Const element22 As String = "element22"
        Friend Const element23 As String = "element23"
        Friend Const element24 As String = "element24"
        Friend Const element31 As String = "element31"
        Friend Const element32 As String = "element32"
        Friend Const element33 As String = "element33"
        Friend Const element34 As String = "element34"
    End Class

    ''' <summary>
    ''' The names of the kernel's CSG (constructive solid geometry) classes and properties.
    ''' </summary>
    Friend NotInheritable Class GCE
        ''' <summary>
        ''' Each member's own spelling is the name it yields through GetConstant. Renaming or
        ''' reordering members changes the text or the underlying numbers.
        ''' </summary>
        Friend Enum Constants
            Plane
            coCSGElement
            diCSGElement
            diBooleanOperationType
            diPlanePoint
            diPlaneVectorX
            diPlaneVectorY
            diPlaneVectorZ
            optItemList
            optNextCSGElement
            optObjectType
        End Enum

        Friend Shared Function GetConstant(constant As Constants) As String
            ' Enum.ToString returns the member name, so Constants.diPlanePoint gives
            ' "diPlanePoint". A cast number with no matching member comes back as its digits, for
            ' example "42".
            Return constant.ToString()
        End Function
    End Class

    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' These names are used as plain text. Each must match the kernel's class or property
        ''' spelling exactly, including case.
        ''' </summary>
        Private Const cClippingElementClass As String = "ClippingElement"
        Private Const cPlaneClass As String = "Plane"
        Private Const cNormalXProperty As String = "normalX"
        Private Const cNormalYProperty As String = "normalY"
        Private Const cNormalZProperty As String = "normalZ"
        Private Const cDistanceFromOriginProperty As String = "distanceFromOrigin"
        Private Const cClippingPlaneProperty As String = "clippingPlane"
        Private Const cGeometryInstanceProperty As String = "geometryInstance"
        Private Const cMirrorPlaneFlagProperty As String = "mirrorPlaneFlag"

        ''' <summary>
        ''' Hidden string number n: the project's GUID-shaped stand-in.
        ''' </summary>
        Private Shared Function GetString(n As Integer) As String
            ' X8 writes n as eight uppercase hex digits, and the other four groups are fixed
            ' zeros. For example, 255 gives "000000FF-0000-0000-0000-000000000000", and -1 gives
            ' "FFFFFFFF-0000-0000-0000-000000000000" through two's complement.
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", n)
        End Function

        ''' <summary>
        ''' Kernel names are handed on as they are.
        ''' </summary>
        Private Shared Function EncodeName(name As String) As String
            ' The argument is returned unchanged, so Nothing in gives Nothing out.
            Return name
        End Function

        Private Shared Function ToKernelName(name As String) As String
            ' Returns its argument unchanged, like EncodeName.
            Return name
        End Function

        Private Shared Function PrepareKernelString(name As String) As String
            ' Returns its argument unchanged, like EncodeName.
            Return name
        End Function

        ''' <summary>
        ''' A value handed to SetDataTypeProperty as it is (the overload follows its type).
        ''' </summary>
        Private Shared Function ToObject(Of T)(value As T) As T
            ' Being generic, the return keeps the argument's static type T. A Double stays Double
            ' and a Double() stays Double(), so the call site still picks the matching
            ' SetDataTypeProperty overload.
            Return value
        End Function

        Private Shared Function ToKernelValue(Of T)(value As T) As T
            ' Returns the value unchanged with its type T kept, the same as ToObject.
            Return value
        End Function

        Private Shared Function ByDefault(Of T)(value As T) As T
            ' Returns the value unchanged with its type T kept.
            Return value
        End Function

        Private Shared Function CreateArgument(Of T)(value As T) As T
            ' Returns the value unchanged with its type T kept.
            Return value
        End Function

        Private Shared Function GetValuePointer(value As Object) As Object
            ' Unlike the generic helpers, parameter and result are both Object. The value comes
            ' back unchanged, but its static type is lost, so callers must cast it before using
            ' typed members.
            Return value
        End Function
    End Class
End Namespace
