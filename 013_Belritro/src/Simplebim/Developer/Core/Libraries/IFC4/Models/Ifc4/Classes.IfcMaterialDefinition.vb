' Abstract base for the material classes, with a row-wrapping constructor and a Boolean-flagged
' one that only calls the parameterless base constructor, so that subclasses can attach a table
' afterwards.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcMaterialDefinition
        Inherits Ifc4Base

#Region " Constructors "
        Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub
#End Region


    End Class
End Namespace
