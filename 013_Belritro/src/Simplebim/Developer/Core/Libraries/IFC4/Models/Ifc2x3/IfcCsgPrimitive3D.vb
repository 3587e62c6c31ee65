' Serves as the abstract base for wrappers of CSG primitive rows. Its protected constructors pass
' a Row or the dummy flag on to the base class. Position resolves the referenced row to a typed
' IfcAxis2Placement3D.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcCsgPrimitive3D
    Inherits IfcGeometricRepresentationItem

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)

    End Sub

    Public Property Position As IfcAxis2Placement3D
        Get
            ' The getter returns Nothing both when no wrapper comes back and when the wrapper is
            ' of another type, so callers cannot tell these cases apart.
            Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow("Position"))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D Then
                Return DirectCast(wrapper, IfcAxis2Placement3D)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcAxis2Placement3D)
            SetReferencedRow("Position", value.Row)
        End Set
    End Property

End Class
End Namespace
