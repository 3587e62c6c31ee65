' Wraps an IfcPropertyEnumeratedValue row as an IfcSimpleProperty whose single reference points to
' an IfcPropertyEnumeration row, which is resolved through the factory.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcPropertyEnumeratedValue
    Inherits IfcSimpleProperty
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyEnumeratedValue)
        SetTable(table, False)
    End Sub

    Public Property EnumerationReference As IfcPropertyEnumeration
        Get
            ' If the referenced row has no wrapper, or its wrapper is not an
            ' IfcPropertyEnumeration, the getter returns Nothing.
            Dim tmp = Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyEnumeratedValue.EnumerationReference))
            If tmp IsNot Nothing AndAlso TypeOf tmp Is IfcPropertyEnumeration Then
                Return DirectCast(tmp, IfcPropertyEnumeration)
            End If
            Return Nothing
        End Get
        Set(value As IfcPropertyEnumeration)
            ' Only the Row of value is stored, so passing Nothing raises a NullReferenceException.
            Me.SetReferencedRow(FieldIds.IfcPropertyEnumeratedValue.EnumerationReference, value.Row)
        End Set
    End Property
End Class
End Namespace
