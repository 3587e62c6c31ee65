' Wraps a relationship row stating that one property depends on another, with string Name,
' Description and Expression fields and two property references. Each reference is read back
' through the model's factory and cast to IfcProperty, and is written as the wrapper's row. The
' model constructor binds a new instance to the IfcPropertyDependencyRelationship table after the
' base constructor has run.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertyDependencyRelationship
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

        Public Property Description As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Description)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Description, value)
            End Set
        End Property

        Public Property Expression As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Expression)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Expression, value)
            End Set
        End Property

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property DependingProperty As IfcProperty
            Get
                ' Returns Nothing when the referenced row does not wrap to an IfcProperty, and the
                ' DependantProperty getter behaves the same way.
                Return TryCast(Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.DependingProperty)), IfcProperty)
            End Get
            Set
                ' Value must not be Nothing, since its Row is read, and the same holds for
                ' DependantProperty.
                Me.SetReferencedRow(TypeFieldNames.DependingProperty, Value.Row)
            End Set
        End Property

        Public Property DependantProperty As IfcProperty
            Get
                Return TryCast(Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.DependantProperty)), IfcProperty)
            End Get
            Set
                Me.SetReferencedRow(TypeFieldNames.DependantProperty, Value.Row)
            End Set
        End Property

#End Region

#Region "CONSTRUCTORS"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The base call must come first, so the table is attached only after base
            ' initialisation has completed.
            MyBase.New()

            Dim table As Table = model.Tables(TableNames.IfcPropertyDependencyRelationship)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
