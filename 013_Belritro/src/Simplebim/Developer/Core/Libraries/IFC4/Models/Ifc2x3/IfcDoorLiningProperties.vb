' Wraps a row as door lining properties, adding one shape-aspect reference to what
' IfcPropertySetDefinition provides. An instance is built from an existing row or from a model's
' table for this entity.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDoorLiningProperties : Inherits IfcPropertySetDefinition

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(927376)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DoorLiningProperties"

    Public Property ShapeAspectStyle As IfcShapeAspect

        Get

            Dim referencedShapeAspect As Ifc2x3Base

            ' The stored row is resolved through the Factory, so the result is the shared wrapper
            ' type, not a raw Row.
            referencedShapeAspect = Me.Factory.GetWrapper(Me.GetReferencedRow(928380))

            ' Nothing is returned both when no row is referenced and when the wrapper is of
            ' another type, so callers cannot tell these cases apart.
            If (Not (referencedShapeAspect Is Nothing) AndAlso TypeOf referencedShapeAspect Is IfcShapeAspect) Then
                Return DirectCast(referencedShapeAspect, IfcShapeAspect)
            Else
                Return Nothing
            End If

        End Get

        Set(value As IfcShapeAspect)
            ' value.Row is read, so value must be non-null.
            Me.SetReferencedRow(928380, value.Row)
        End Set

    End Property

#End Region

End Class

End Namespace
