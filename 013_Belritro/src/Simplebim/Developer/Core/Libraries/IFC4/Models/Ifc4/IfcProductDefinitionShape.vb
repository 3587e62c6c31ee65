' Concrete product representation wrapper with no properties of its own; the model constructor
' binds the table named IfcProductDefinitionShape.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcProductDefinitionShape
        Inherits IfcProductRepresentation

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)

            Dim oTable As Table = model.Tables.Item(NameOf(IfcProductDefinitionShape))
            Me.SetTable(oTable, False)

        End Sub

    End Class

End Namespace
