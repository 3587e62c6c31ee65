' Wraps a row as a link between two draughting callouts, one relating and one related, along with
' a name and a description. Each reference getter reads a row under its own key, wraps it through
' the Factory and returns it only when it is an IfcDraughtingCallout. Setters store the callout's
' Row. Because the two references use different keys, setting one leaves the other unchanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDraughtingCalloutRelationship : Inherits Ifc2x3Base

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag is not passed on; the base's parameterless constructor runs, as it does for the
    ''' model constructor below.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Attaches this entity's table from the model, passing False to SetTable.
    ''' </summary>
    Public Sub New(model As Model)

        Dim todsTable As Table

        todsTable = model.Tables(1251194)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DraughtingCalloutRelationship"

    Public Property Name As String
        Get
            Return Me.GetStringValue(1275390)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(1275390, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return Me.GetStringValue(1275482)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(1275482, value)
        End Set
    End Property

    Public Property RelatingDraughtingCallout As IfcDraughtingCallout

        Get

            Dim referencedIfcDraughtingCallout As Ifc2x3Base

            referencedIfcDraughtingCallout = Me.Factory.GetWrapper(Me.GetReferencedRow(1275588))

            ' Nothing is returned for a missing row or for a wrapper of another type.
            If (Not (referencedIfcDraughtingCallout Is Nothing) AndAlso TypeOf referencedIfcDraughtingCallout Is IfcDraughtingCallout) Then
                Return DirectCast(referencedIfcDraughtingCallout, IfcDraughtingCallout)
            Else
                Return Nothing
            End If

        End Get

        Set(value As IfcDraughtingCallout)
            ' value must be non-null, since its Row is stored.
            Me.SetReferencedRow(1275588, value.Row)
        End Set

    End Property

    Public Property RelatedDraughtingCallout As IfcDraughtingCallout

        Get

            Dim referencedIfcDraughtingCallout As Ifc2x3Base

            referencedIfcDraughtingCallout = Me.Factory.GetWrapper(Me.GetReferencedRow(1275722))

            If (Not (referencedIfcDraughtingCallout Is Nothing) AndAlso TypeOf referencedIfcDraughtingCallout Is IfcDraughtingCallout) Then
                Return DirectCast(referencedIfcDraughtingCallout, IfcDraughtingCallout)
            Else
                Return Nothing
            End If

        End Get

        Set(value As IfcDraughtingCallout)
            ' The same rule applies as for RelatingDraughtingCallout. Nothing here compares the
            ' two slots, so one callout can be assigned to both.
            Me.SetReferencedRow(1275722, value.Row)
        End Set

    End Property

#End Region

End Class

End Namespace
