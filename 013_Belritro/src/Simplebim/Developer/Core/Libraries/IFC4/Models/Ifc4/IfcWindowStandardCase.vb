' Adds no columns of its own to IfcWindow; its Model constructor binds the instance to the table
' keyed by EntityKeys.IfcWindowStandardCase rather than by a literal name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcWindowStandardCase : Inherits IfcWindow
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables(EntityKeys.IfcWindowStandardCase), False)
        End Sub
    End Class
End Namespace
