' Wraps an enumerated-value property row and exposes its EnumerationReference as a typed
' IfcPropertyEnumeration. A new instance built from a model takes the Boolean base constructor
' path and is attached to that model's IfcPropertyEnumeratedValue table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertyEnumeratedValue
        Inherits IfcSimpleProperty

#Region "INPUT-FIELD PROPERTIES"

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property EnumerationReference As IfcPropertyEnumeration
            Get
                ' TryCast gives Nothing, not an exception, when the referenced row wraps to
                ' another type. Writing requires a non-null value, because its Row is read.
                Return TryCast(Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.EnumerationReference)), IfcPropertyEnumeration)
            End Get
            Set
                Me.SetReferencedRow(TypeFieldNames.EnumerationReference, Value.Row)
            End Set
        End Property

#End Region

#Region "INVERSE PROPERTIES"

#End Region

#Region "CONSTRUCTORS"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(TableNames.IfcPropertyEnumeratedValue)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
