' Wraps a row of the IfcCsgSolid table. TreeRootExpression resolves its referenced row through the
' factory to a wrapper typed only as Ifc2x3Base, unlike the typed Position on IfcCsgPrimitive3D.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCsgSolid
    Inherits IfcSolidModel

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(dummy:=True)

        Dim table As Table = model.Tables("IfcCsgSolid")
        SetTable(table, False)
    End Sub

    Public Property TreeRootExpression As Ifc2x3Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow("TreeRootExpression"))
        End Get
        Set(value As Ifc2x3Base)
            ' value must not be Nothing, since its Row is read before the reference is set.
            SetReferencedRow("TreeRootExpression", value.Row)
        End Set
    End Property

End Class
End Namespace
