' Wraps a row as door panel properties: two strings, a nullable width and a shape-aspect
' reference. Each is read and written through the base class under its own numeric attribute key.
' Scalars pass straight through, while the reference is resolved into a typed wrapper via the
' Factory.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDoorPanelProperties : Inherits IfcPropertySetDefinition

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(928478)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DoorPanelProperties"

    Public Property PanelOperation As String
        Get
            Return Me.GetStringValue(928624)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(928624, value)
        End Set
    End Property

    ''' <summary>
    ''' The Double? type lets the width be absent, which stays distinct from a width of 0.
    ''' </summary>
    Public Property PanelWidth As Double?
        Get
            Return Me.GetDoubleValue(928716)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(928716, value)
        End Set
    End Property

    Public Property PanelPosition As String
        Get
            Return Me.GetStringValue(928800)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(928800, value)
        End Set
    End Property

    Public Property ShapeAspectStyle As IfcShapeAspect

        Get

            Dim referencedShapeAspect As Ifc2x3Base

            ' The referenced row is wrapped by the Factory before its type is checked.
            referencedShapeAspect = Me.Factory.GetWrapper(Me.GetReferencedRow(928890))

            ' A missing row and a wrapper of another type both yield Nothing.
            If (Not (referencedShapeAspect Is Nothing) AndAlso TypeOf referencedShapeAspect Is IfcShapeAspect) Then
                Return DirectCast(referencedShapeAspect, IfcShapeAspect)
            Else
                Return Nothing
            End If

        End Get

        Set(value As IfcShapeAspect)
            ' value must be non-null, because its Row is what gets stored.
            Me.SetReferencedRow(928890, value.Row)
        End Set

    End Property

#End Region

End Class

End Namespace
