' Exposes an IfcProjectOrder row as an IfcControl whose string fields are read and written by
' field id through the base class accessors. The row constructor wraps an existing row. The model
' constructor first runs the base constructor with True and then attaches the wrapper to the
' model's IfcProjectOrder table, so the table is set before any property is used. Each property
' maps to its own FieldIds.IfcProjectOrder entry.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcProjectOrder
    Inherits IfcControl

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcProjectOrder)
        SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectOrder.PredefinedType)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectOrder.PredefinedType, value)
        End Set
    End Property

    Public Property [Status] As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectOrder.[Status])
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectOrder.[Status], value)
        End Set
    End Property

    Public Property LongDescription As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectOrder.LongDescription)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectOrder.LongDescription, value)
        End Set
    End Property

End Class
End Namespace
