Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' The connected faces of a solid, defined by its outer boundary, form a closed 2-manifold.
    ''' </summary>
    Public MustInherit Class IfcManifoldSolidBrep
        Inherits IfcSolidModel

        ''' <summary>
        ''' MustInherit with only protected constructors, so only concrete subclasses can be
        ''' created.
        ''' </summary>
        Protected Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Closed shell defining the outer boundary of a connected, manifold set of boundary elements, forming a closed solid.
        ''' </summary>
        Public Property Outer As IfcClosedShell
            Get
                ' Nothing when Outer is unset or refers to something other than an IfcClosedShell.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.Outer))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcClosedShell Then
                    Return DirectCast(obj, IfcClosedShell)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcClosedShell)
                ' The value must not be Nothing: value.Row on Nothing throws, so the outer shell
                ' cannot be cleared through this setter.
                SetReferencedRow(Ifc2x3AttributeNames.Outer, value.Row)
            End Set
        End Property
    End Class
End Namespace
