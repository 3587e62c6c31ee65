' Wraps an edge row that points to another IfcEdge and carries a nullable Boolean, and binds new
' instances to model.Tables(19). EdgeElement resolves its referenced row through
' Factory.GetWrapper and returns Nothing unless the result is an IfcEdge.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOrientedEdge
        Inherits IfcEdge

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(19)
            Me.SetTable(table, False)
        End Sub

        Public Property EdgeElement As IfcEdge
            Get
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(6))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcEdge) then
                    Return Ctype(wrapper, IfcEdge)
                end if
                Return Nothing
            End Get
            Set(value As IfcEdge)
                ' value must not be Nothing, since its Row is read directly.
                Me.SetReferencedRow(6, value.Row)
            End Set
        End Property

        Public Property Orientation As Boolean?
            Get
                ' As a Boolean?, the value can be Nothing as well as True or False, and the setter
                ' also accepts Nothing.
                Return MyBase.GetBooleanValue(17)
            End Get
            Set(value As Boolean?)
                MyBase.SetBooleanValueIfChanged(17, value)
            End Set
        End Property

    End Class
End Namespace
