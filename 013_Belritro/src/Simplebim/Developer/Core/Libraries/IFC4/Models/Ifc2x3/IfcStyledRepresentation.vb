' Wraps a styled representation row with no properties of its own; the model constructor runs the
' dummy base constructor, then attaches the styled representation table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStyledRepresentation
    Inherits IfcStyleModel

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.StyledRepresentation)
        Me.SetTable(table, False)
    End Sub

End Class
End Namespace
