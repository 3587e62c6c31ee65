' Wraps a row of the IfcProjectLibrary table as an IfcContext, either around an existing row or
' bound to the model's IfcProjectLibrary table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcProjectLibrary
    Inherits IfcContext
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcProjectLibrary)
        SetTable(table, False)

    End Sub
End Class
End Namespace
