Imports Belritro.Simplebim.Developer.Core.Units

Namespace Geometry
    ' Written for part 010 from the callers (Point3DDoubleWithUnit.Clone in ReferenceGeometry.vb): the 2D and 3D
    ' constructors, a point of the base class in the given length unit.
    Partial Public Class Point3DDoubleWithUnit

        Public Sub New(x As Double, y As Double, unitName As DimensionalUnitName)
            MyBase.New(x, y)
            Me._unitName = unitName
        End Sub

        Public Sub New(x As Double, y As Double, z As Double, unitName As DimensionalUnitName)
            MyBase.New(x, y, z)
            Me._unitName = unitName
        End Sub

    End Class
End Namespace
