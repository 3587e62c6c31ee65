' Wraps an IfcPropertyBoundedValue row as an IfcSimpleProperty. Its Unit getter returns whatever
' wrapper the factory builds for the referenced row, typed only as Ifc4Base, so callers must test
' the concrete type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcPropertyBoundedValue
    Inherits IfcSimpleProperty
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyBoundedValue)
        SetTable(table, False)
    End Sub

    Public Property Unit As Ifc4Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyBoundedValue.Unit))
        End Get
        Set(value As Ifc4Base)
            Me.SetReferencedRow(FieldIds.IfcPropertyBoundedValue.Unit, value.Row)
        End Set
    End Property
End Class
End Namespace
