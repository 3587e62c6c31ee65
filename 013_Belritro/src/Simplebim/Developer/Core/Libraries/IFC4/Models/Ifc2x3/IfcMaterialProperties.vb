' Wraps a data-cube Row as an abstract material-properties entity and exposes the material it
' references. Subclasses either wrap an existing row or call the Boolean constructor and then bind
' a table of their own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public MustInherit Class IfcMaterialProperties : Inherits Ifc2x3Base
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub

        Public Property Material As IfcMaterial
            Get
                ' Yields Nothing when the reference is empty or when the factory builds a wrapper
                ' of some other type.
                Dim value = Factory.GetWrapper(GetReferencedRow(ProtectedStrings.Get(1280654)))
                If value IsNot Nothing AndAlso TypeOf value Is IfcMaterial Then
                    Return DirectCast(value, IfcMaterial)
                End If
                Return Nothing
            End Get
            Set(value As IfcMaterial)
                ' value must not be Nothing, since its Row is read directly.
                SetReferencedRow(ProtectedStrings.Get(1280654), value.Row)
            End Set
        End Property

    End Class

End Namespace
