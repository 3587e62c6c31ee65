' Abstract base for profile definitions that adds a Position reference to IfcProfileDef. Both
' constructors are Protected and only forward to the base, so instances come only from subclasses.
' Position resolves referenced row 7 through Factory.GetWrapper and yields Nothing unless the
' result is an IfcAxis2Placement2D.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public MustInherit Class IfcParameterizedProfileDef
        Inherits IfcProfileDef

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property Position As IfcAxis2Placement2D
            Get
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(7))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcAxis2Placement2D) then
                    Return Ctype(wrapper, IfcAxis2Placement2D)
                end if
                Return Nothing
            End Get
            Set(value As IfcAxis2Placement2D)
                ' value must not be Nothing, as its Row is read directly.
                Me.SetReferencedRow(7, value.Row)
            End Set
        End Property

    End Class
End Namespace
