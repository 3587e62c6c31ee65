' Concrete IfcExternalReference over the "IfcExternallyDefinedTextFont" table; it has only the
' inherited string columns.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcExternallyDefinedTextFont
    Inherits IfcExternalReference
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        MyBase.New(True)
        ' The key must match the table name in the model; SetTable then attaches that table to
        ' this new instance.
        Dim table = model.Tables("IfcExternallyDefinedTextFont")
        SetTable(table, False)
    End Sub
End Class
End Namespace
