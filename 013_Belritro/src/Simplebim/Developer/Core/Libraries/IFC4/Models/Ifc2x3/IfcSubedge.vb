' Wraps a subedge row and adds a typed ParentEdge reference on top of the members it inherits from
' IfcEdge.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSubedge
    Inherits IfcEdge

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.Subedge)
        Me.SetTable(table, False)
    End Sub

    Public Property ParentEdge() As IfcEdge
        Get
            ' Returns Nothing when the referenced row does not wrap as an IfcEdge.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ParentEdge")), IfcEdge)
        End Get
        Set(ByVal value As IfcEdge)
            Me.SetReferencedRow("ParentEdge", value.Row)
        End Set
    End Property
End Class
End Namespace
