' Wraps one row of the model's IfcDerivedUnitElement table, pairing a reference to a named unit
' with a nullable integer exponent. Unit is resolved through Factory.GetWrapper and kept only if
' the wrapper is an IfcNamedUnit. Exponent is read and written as an integer column.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDerivedUnitElement
        Inherits Ifc2x3Base
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)

            Dim NewTable As Table = model.Tables("IfcDerivedUnitElement")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "Unit"

        Public Property Unit As IfcNamedUnit
            Get
                Dim Wrapper As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("Unit"))
                ' A referenced row that wraps to any other type reads as Nothing, the same result
                ' as when the factory yields no wrapper.
                If Wrapper IsNot Nothing AndAlso TypeOf (Wrapper) Is IfcNamedUnit Then
                    Return CType(Wrapper, IfcNamedUnit)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcNamedUnit)
                ' value must not be Nothing, because its Row is read here.
                MyBase.SetReferencedRow("Unit", value.Row)
            End Set
        End Property
#End Region

#Region "Exponent"

        Public Property Exponent As Integer?
            Get
                Return MyBase.GetIntegerValue("Exponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("Exponent", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
