' Wraps an IfcPropertyEnumeration row as an IfcPropertyAbstraction that holds a Name string and a
' Unit reference. It is the target of IfcPropertyEnumeratedValue's EnumerationReference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcPropertyEnumeration
    Inherits IfcPropertyAbstraction
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyEnumeration)
        SetTable(table, False)
    End Sub

    Public Property Name As String
        Get
            Return Me.GetStringValue(FieldIds.IfcPropertyEnumeration.Name)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcPropertyEnumeration.Name, value)
        End Set
    End Property

    Public Property Unit As Ifc4Base
        Get
            ' Unlike the typed getters, Unit returns the factory's wrapper as Ifc4Base without
            ' checking its type.
            Return Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyEnumeration.Unit))
        End Get
        Set(value As Ifc4Base)
            Me.SetReferencedRow(FieldIds.IfcPropertyEnumeration.Unit, value.Row)
        End Set
    End Property
End Class
End Namespace
