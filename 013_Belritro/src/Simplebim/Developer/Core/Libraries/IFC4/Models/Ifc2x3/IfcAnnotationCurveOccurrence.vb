' Wraps a row of the IFC2x3 annotation curve occurrence table. It adds no columns to
' IfcAnnotationOccurrence and serves as a base that subclasses can bind to their own tables.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcAnnotationCurveOccurrence
    Inherits IfcAnnotationOccurrence

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Forwards the dummy flag, so a subclass can skip this class's table and set its own.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableAnnotationCurveOccurrence)
        SetTable(table, False)
    End Sub

End Class
End Namespace
