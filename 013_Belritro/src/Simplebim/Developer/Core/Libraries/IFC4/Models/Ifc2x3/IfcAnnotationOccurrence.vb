' Abstract base for annotation occurrence wrappers. It only forwards its row and dummy
' constructors to IfcStyledItem, leaving each subclass to choose the table.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcAnnotationOccurrence
    Inherits IfcStyledItem

    Protected Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class
End Namespace
