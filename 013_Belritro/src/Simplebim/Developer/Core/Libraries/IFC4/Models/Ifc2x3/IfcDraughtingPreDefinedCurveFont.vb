' Wraps a row as a predefined draughting curve font whose attributes all come from
' IfcPreDefinedCurveFont. The model constructor then attaches this entity's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDraughtingPreDefinedCurveFont : Inherits IfcPreDefinedCurveFont

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(929464)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

End Class

End Namespace
