' Wraps an IfcCurveStyleFontPattern row that has no typed properties of its own. It can only be
' created from an existing row or from the model's IfcCurveStyleFontPattern table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcCurveStyleFontPattern
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(Tables.IfcCurveStyleFontPattern)
            Me.SetTable(table, False)
        End Sub

    End Class
End Namespace
