' Abstract layer between the root wrapper and property-set definitions that only forwards both
' constructor forms, row-wrapping and dummy-flagged, to its base.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public MustInherit Class IfcPropertyDefinition
        Inherits IfcRoot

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
