' Wraps a CSG solid whose single property references the root of its expression tree. A new
' wrapper binds to the "IfcCsgSolid" table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCsgSolid

        Inherits IfcSolidModel

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCsgSolid")
            SetTable(table, False)
        End Sub

#End Region

#Region "properties"

        Public Property TreeRootExpression As Ifc4Base
            Get
                ' No type check is made, so whatever the factory wraps is returned as Ifc4Base.
                ' Assigning Nothing throws on Value.Row.
                Return Me.Factory.GetWrapper(GetReferencedRow("TreeRootExpression"))
            End Get
            Set
                SetReferencedRow("TreeRootExpression", Value.Row)
            End Set
        End Property

#End Region

    End Class
End Namespace
