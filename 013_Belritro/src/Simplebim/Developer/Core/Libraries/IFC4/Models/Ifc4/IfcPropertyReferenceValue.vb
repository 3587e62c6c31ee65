' Wraps an IfcPropertyReferenceValue row as an IfcSimpleProperty with a UsageName string and a
' PropertyReference link to another row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcPropertyReferenceValue
    Inherits IfcSimpleProperty
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyReferenceValue)
        SetTable(table, False)
    End Sub

    Public Property UsageName As String
        Get
            Return Me.GetStringValue(FieldIds.IfcPropertyReferenceValue.UsageName)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcPropertyReferenceValue.UsageName, value)
        End Set
    End Property

    Public Property PropertyReference As Ifc4Base
        Get
            ' The referenced row may be of any type. The factory's wrapper is returned as
            ' Ifc4Base, so callers must check its concrete type before casting.
            Return Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyReferenceValue.PropertyReference))
        End Get
        Set(value As Ifc4Base)
            Me.SetReferencedRow(FieldIds.IfcPropertyReferenceValue.PropertyReference, value.Row)
        End Set
    End Property
End Class
End Namespace
