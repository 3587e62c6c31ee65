' Wraps an IfcProjectionElement row as an IfcFeatureElementAddition with one string field. The
' model constructor attaches the wrapper to the model's IfcProjectionElement table, and the row
' constructor wraps a row that already exists.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcProjectionElement
    Inherits IfcFeatureElementAddition
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcProjectionElement)
        SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectionElement.PredefinedType)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectionElement.PredefinedType, value)
        End Set
    End Property
End Class
End Namespace
