' Wraps an IfcLibraryReference row with no properties of its own, either around an existing Row or
' bound to the model's "IfcLibraryReference" table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcLibraryReference
    Inherits IfcExternalReference
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcLibraryReference")
        Me.SetTable(table, False)
    End Sub
End Class
End Namespace
