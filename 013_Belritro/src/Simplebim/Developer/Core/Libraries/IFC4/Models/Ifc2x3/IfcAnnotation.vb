' Wraps a row of the IFC2x3 annotation table. It takes every member from IfcProduct and only
' chooses its own table when built from a model.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcAnnotation
    Inherits IfcProduct

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableAnnotation)
        SetTable(table, False)
    End Sub

End Class
End Namespace
