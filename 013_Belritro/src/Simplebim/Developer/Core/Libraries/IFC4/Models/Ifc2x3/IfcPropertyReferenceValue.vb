' Wraps a reference-value property row that holds a string UsageName and a PropertyReference to
' another row of any wrapper type. Reads wrap the referenced row through the factory without
' casting, and writes store the given wrapper's row. The model constructor attaches a new instance
' to the IfcPropertyReferenceValue table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertyReferenceValue
        Inherits IfcSimpleProperty

#Region "INPUT-FIELD PROPERTIES"

        Public Property UsageName As String
            Get
                Return Me.GetStringValue(TypeFieldNames.UsageName)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.UsageName, value)
            End Set
        End Property

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property PropertyReference As Ifc2x3Base
            Get
                ' No type check is done, so the result can be any wrapper the factory produces for
                ' that row. Setting requires a non-null value, because its Row is read.
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.PropertyReference))
            End Get
            Set
                Me.SetReferencedRow(TypeFieldNames.PropertyReference, Value.Row)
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

            Dim table As Table = model.Tables(TableNames.IfcPropertyReferenceValue)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
