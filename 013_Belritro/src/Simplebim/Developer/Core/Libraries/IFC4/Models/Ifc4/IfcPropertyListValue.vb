' Wraps an IfcPropertyListValue row as an IfcSimpleProperty. Its Unit reference is returned as
' whatever Ifc4Base wrapper the factory builds for the row, without a type check, and the setter
' stores value.Row, so value must not be Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcPropertyListValue
    Inherits IfcSimpleProperty
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyListValue)
        SetTable(table, False)
    End Sub

    Public Property Unit As Ifc4Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyListValue.Unit))
        End Get
        Set(value As Ifc4Base)
            Me.SetReferencedRow(FieldIds.IfcPropertyListValue.Unit, value.Row)
        End Set
    End Property
End Class
End Namespace
