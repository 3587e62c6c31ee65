' Wraps a property enumeration row that has a string Name field and a Unit reference, which is
' returned untyped as whatever wrapper the factory produces. The model constructor runs the base
' constructor and then attaches the instance to the IfcPropertyEnumeration table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertyEnumeration
        Inherits Ifc2x3Base

#Region "INPUT-FIELD PROPERTIES"

        Public Property Name As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Name, value)
            End Set
        End Property

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property Unit As Ifc2x3Base
            Get
                ' Any wrapper type is accepted and returned without a cast, so callers must test
                ' its type themselves. The setter needs a non-null value, because it reads Row.
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.Unit))
            End Get
            Set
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
            MyBase.New()

            Dim table As Table = model.Tables(TableNames.IfcPropertyEnumeration)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
