' Wraps a data-model row as the draughting predefined curve font entity, either around an existing
' row or by fetching this entity's table from a model and passing it to SetTable.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcDraughtingPreDefinedCurveFont
    Inherits IfcPreDefinedCurveFont

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.new(True)
        Dim t = model.Tables(TABLE_IFCDRAUGHTINGPREDEFINEDCURVEFONT)
        SetTable(t, False)
    End Sub
#End Region
End Class
End Namespace
