' Wraps a single-value property row and exposes its Unit reference as an untyped wrapper from the
' model's factory. A model-based instance takes the Boolean base constructor path and is then
' bound to the IfcPropertySingleValue table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertySingleValue
        Inherits IfcSimpleProperty

#Region "INPUT-FIELD PROPERTIES"

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property Unit As Ifc2x3Base
            Get
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.Unit))
            End Get
            Set
                ' The assigned value must not be Nothing, because its Row is read before the
                ' reference is stored.
                Me.SetReferencedRow(TypeFieldNames.Unit, Value.Row)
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

            Dim table As Table = model.Tables(TableNames.IfcPropertySingleValue)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
