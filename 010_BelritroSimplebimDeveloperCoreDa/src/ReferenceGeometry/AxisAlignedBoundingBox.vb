' Holds an axis-aligned box as six Double bounds, a minimum and a maximum on each of the X, Y and
' Z axes. Values are fixed by the constructors and are read-only afterwards. Equality is exact on
' all six bounds, and the hash is built from the same six bounds. The ordering compares the same
' fields field by field, so boxes that sort as equal are also equal under Equals for ordinary
' numbers.
Imports jalroNia.Core.Application.Belritro.simplebimCoreConvertCStructuresCSTR
Imports jalroNia.Core.Math.FloatOperations

Namespace ReferenceGeometry
    <DebuggerDisplay("XMin={XMin}, YMin={YMin}, ZMin={ZMin},XMax={XMax}, YMax={YMax}, ZMax={ZMax}")>
    Public Structure AxisAlignedBoundingBox
        Implements IComparable(Of AxisAlignedBoundingBox), IEquatable(Of AxisAlignedBoundingBox)
        ''' <summary>
        ''' Widens each Single to Double, so a box built here equals a Double-built box only when
        ''' the Double arguments are exactly the widened values; for example, 0.1F widens to a
        ''' Double slightly above 0.1.
        ''' </summary>
        Sub New(xMin As Single, yMin As Single, zMin As Single, xMax As Single, yMax As Single, zMax As Single)
            Me.XMin = CType(xMin, Double)
            Me.YMin = CType(yMin, Double)
            Me.ZMin = CType(zMin, Double)
            Me.XMax = CType(xMax, Double)
            Me.YMax = CType(yMax, Double)
            Me.ZMax = CType(zMax, Double)
        End Sub
        ''' <summary>
        ''' Stores the bounds as given, with no check that each minimum is at most its maximum.
        ''' </summary>
        Sub New(xMin As Double, yMin As Double, zMin As Double, xMax As Double, yMax As Double, zMax As Double)
            Me.XMin = xMin
            Me.YMin = yMin
            Me.ZMin = zMin
            Me.XMax = xMax
            Me.YMax = yMax
            Me.ZMax = zMax
        End Sub

        Public ReadOnly Property XMin As Double
        Public ReadOnly Property YMin As Double
        Public ReadOnly Property ZMin As Double
        Public ReadOnly Property XMax As Double
        Public ReadOnly Property YMax As Double
        Public ReadOnly Property ZMax As Double

        ''' <summary>
        ''' Implemented for absolute equality when comparing local variables with double values.
        ''' </summary>
        Public Overloads Function Equals(ByVal obj As AxisAlignedBoundingBox) As Boolean Implements IEquatable(Of AxisAlignedBoundingBox).Equals
            ' Compares with no tolerance, checking the fields in the same order that CompareTo
            ' uses.
            If Me.XMin <> obj.XMin Then Return False
            If Me.YMin <> obj.YMin Then Return False
            If Me.ZMin <> obj.ZMin Then Return False
            If Me.XMax <> obj.XMax Then Return False
            If Me.YMax <> obj.YMax Then Return False
            If Me.ZMax <> obj.ZMax Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Implements the frequently used hash solution in Visual Basic
        ''' See here: https://www.devjoker.com/contents/Post/View/1047/Comparing-Objects-the-Basics
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' Combines the six component hashes with XOR, so boxes equal under Equals always get
            ' the same hash.
            Return Me.XMin.GetHashCode() Xor
                   Me.YMin.GetHashCode() Xor
                   Me.ZMin.GetHashCode() Xor
                   Me.XMax.GetHashCode() Xor
                   Me.YMax.GetHashCode() Xor
                   Me.ZMax.GetHashCode()
        End Function

        ''' <summary>
        ''' Delegates to Equals, so the operators are exact as well.
        ''' </summary>
        Public Shared Operator =(ByVal left As AxisAlignedBoundingBox, ByVal right As AxisAlignedBoundingBox) As Boolean
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
            Return left.Equals(right)
        End Operator
        Public Shared Operator <>(ByVal left As AxisAlignedBoundingBox, ByVal right As AxisAlignedBoundingBox) As Boolean
            Return Not (left = right)
        End Operator

        Public Function CompareTo(other As AxisAlignedBoundingBox) As Integer Implements IComparable(Of AxisAlignedBoundingBox).CompareTo

            ' The first differing field decides the order. For example, XMin 0 against 1 returns
            ' -1 even if the first box's YMin is larger.
            If Me.XMin < other.XMin Then Return -1
            If Me.XMin > other.XMin Then Return 1

            If Me.YMin < other.YMin Then Return -1
            If Me.YMin > other.YMin Then Return 1

            If Me.ZMin < other.ZMin Then Return -1
            If Me.ZMin > other.ZMin Then Return 1

            ' The maximum bounds are reached only when all three minimum bounds tie.
            If Me.XMax < other.XMax Then Return -1
            If Me.XMax > other.XMax Then Return 1

            If Me.YMax < other.YMax Then Return -1
            If Me.YMax > other.YMax Then Return 1

            If Me.ZMax < other.ZMax Then Return -1
            If Me.ZMax > other.ZMax Then Return 1

            Return 0
        End Function
    End Structure
End Namespace
