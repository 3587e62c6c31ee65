' Wraps one IFC2x3 2D composite curve, built either around an existing row or around the matching
' table of a model. It adds no columns of its own beyond IfcCompositeCurve.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class Ifc2DCompositeCurve
    Inherits IfcCompositeCurve

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        ' Passing True picks the base's dummy constructor instead of a model constructor, so the
        ' table this wrapper uses is the one chosen on the next lines.
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTable2DCompositeCurve)
        SetTable(table, False)
    End Sub

End Class
End Namespace
