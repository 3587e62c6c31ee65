' Concrete representation wrapper. Its model constructor goes through the base's protected flag
' constructor, so the new instance is bound only to the IfcProductDefinitionShape table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProductDefinitionShape : Inherits IfcProductRepresentation


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProductDefinitionShape"), False)
        End Sub

    End Class


End Namespace
