' Wraps one row of the model's IfcDerivedProfileDef table and exposes its columns as typed
' properties. ParentProfile and Operator are references. Reading one passes the referenced row
' through Factory.GetWrapper and keeps the result only if it has the expected type; writing one
' stores the given object's Row. Label is a plain string column. An instance either wraps an
' existing Row or, given a Model, binds to the table it finds by name through SetTable.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDerivedProfileDef
        Inherits IfcProfileDef
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The Boolean argument selects the base constructor that takes no Row, so the instance
            ' is tied to its table only by the SetTable call below.
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDerivedProfileDef")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "ParentProfile"
        Public Property ParentProfile As IfcProfileDef
            Get
                ' Nothing comes back both when the factory yields no wrapper and when the wrapper
                ' it yields is not a profile definition.
                Dim Wrapper As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("ParentProfile"))
                If Wrapper IsNot Nothing AndAlso TypeOf (Wrapper) Is IfcProfileDef Then
                    Return CType(Wrapper, IfcProfileDef)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcProfileDef)
                ' value must not be Nothing, because its Row is read before the reference is
                ' stored; the Operator setter below has the same rule.
                MyBase.SetReferencedRow("ParentProfile", value.Row)
            End Set
        End Property
#End Region

#Region "Operator"
        Public Property [Operator] As IfcCartesianTransformationOperator2D
            Get
                Dim Wrapper As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("Operator"))
                If Wrapper IsNot Nothing AndAlso TypeOf (Wrapper) Is IfcCartesianTransformationOperator2D Then
                    Return CType(Wrapper, IfcCartesianTransformationOperator2D)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcCartesianTransformationOperator2D)
                MyBase.SetReferencedRow("Operator", value.Row)
            End Set
        End Property
#End Region

#Region "Label"

        Public Property Label As String
            Get
                Return MyBase.GetStringValue("Label")
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("Label", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
