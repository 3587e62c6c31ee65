' Abstract layer under the property definition wrapper that adds no fields and forwards the
' row-wrapping and dummy-flagged constructors to its base.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public MustInherit Class IfcPropertySetDefinition
        Inherits IfcPropertyDefinition

#Region "CONSTRUCTORS"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub


        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

#End Region

    End Class
End Namespace
