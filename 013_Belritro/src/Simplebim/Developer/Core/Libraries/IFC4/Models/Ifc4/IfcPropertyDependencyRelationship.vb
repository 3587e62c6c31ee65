' Wraps an IfcPropertyDependencyRelationship row that links two IfcProperty rows with a string
' Expression. Both property links are stored as referenced rows and read back through the model's
' factory. A getter returns Nothing when the stored row has no wrapper of type IfcProperty. The
' model constructor binds the wrapper to the model's IfcPropertyDependencyRelationship table
' before any field is touched.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcPropertyDependencyRelationship
    Inherits IfcResourceLevelRelationship
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertyDependencyRelationship)
        SetTable(table, False)
    End Sub

    Public Property DependingProperty As IfcProperty
        Get
            ' A wrapper of any type other than IfcProperty is treated like a missing reference and
            ' gives Nothing.
            Dim tmp = Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyDependencyRelationship.DependingProperty))
            If tmp IsNot Nothing AndAlso TypeOf tmp Is IfcProperty Then
                Return DirectCast(tmp, IfcProperty)
            End If
            Return Nothing
        End Get
        Set(value As IfcProperty)
            ' The value must not be Nothing, since its Row is read in order to store the
            ' reference.
            Me.SetReferencedRow(FieldIds.IfcPropertyDependencyRelationship.DependingProperty, value.Row)
        End Set
    End Property

    Public Property DependantProperty As IfcProperty
        Get
            Dim tmp = Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcPropertyDependencyRelationship.DependantProperty))
            If tmp IsNot Nothing AndAlso TypeOf tmp Is IfcProperty Then
                Return DirectCast(tmp, IfcProperty)
            End If
            Return Nothing
        End Get
        Set(value As IfcProperty)
            Me.SetReferencedRow(FieldIds.IfcPropertyDependencyRelationship.DependantProperty, value.Row)
        End Set
    End Property

    Public Property Expression As String
        Get
            Return Me.GetStringValue(FieldIds.IfcPropertyDependencyRelationship.Expression)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcPropertyDependencyRelationship.Expression, value)
        End Set
    End Property
End Class
End Namespace
