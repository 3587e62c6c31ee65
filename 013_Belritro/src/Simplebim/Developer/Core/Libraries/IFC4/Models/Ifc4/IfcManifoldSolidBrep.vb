' Abstract base holding one typed reference, Outer, to an IfcClosedShell wrapper. Both
' constructors are protected, so only derived classes create instances.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcManifoldSolidBrep
        Inherits IfcSolidModel

        Protected Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Protected Sub New(ByVal dummy As Boolean)

            MyBase.New(dummy)

        End Sub

        Public Property Outer() As IfcClosedShell

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcManifoldSolidBrepOuterName))
                ' A referenced row whose wrapper is not an IfcClosedShell reads back as Nothing.
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcClosedShell Then Return DirectCast(value, IfcClosedShell) Else Return Nothing
            End Get
            Set(ByVal value As IfcClosedShell)

                ' value must not be Nothing, since its Row is read before the reference is stored.
                SetReferencedRow(IfcManifoldSolidBrepOuterName, value.Row)
            End Set
        End Property

    End Class

End Namespace
