' Wraps a row as a door style type, adding two strings and two nullable Boolean flags to
' IfcTypeProduct. Each property maps to one attribute key and passes values straight to the base
' getters and setters.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDoorStyle : Inherits IfcTypeProduct

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(928986)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DoorStyle"

    Public Property OperationType As String
        Get
            Return Me.GetStringValue(929028)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(929028, value)
        End Set
    End Property

    Public Property ConstructionType As String
        Get
            Return Me.GetStringValue(929098)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(929098, value)
        End Set
    End Property

    ''' <summary>
    ''' Boolean? allows three states: True, False, or Nothing. Callers must handle Nothing before
    ''' using the flag in a condition.
    ''' </summary>
    Public Property ParameterTakesPrecedence As Boolean?
        Get
            Return Me.GetBooleanValue(929174)
        End Get
        Set(value As Boolean?)
            Me.SetBooleanValueIfChanged(929174, value)
        End Set
    End Property

    ''' <summary>
    ''' This flag is three-state as well and is kept under its own key, separate from
    ''' ParameterTakesPrecedence.
    ''' </summary>
    Public Property Sizeable As Boolean?
        Get
            Return Me.GetBooleanValue(929266)
        End Get
        Set(value As Boolean?)
            Me.SetBooleanValueIfChanged(929266, value)
        End Set
    End Property

#End Region

End Class

End Namespace
