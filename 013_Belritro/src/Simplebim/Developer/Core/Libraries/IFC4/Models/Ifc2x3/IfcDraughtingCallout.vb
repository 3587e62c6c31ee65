' Wraps a row as a draughting callout whose Contents is a list of references to rows of any
' wrapped type. The getter maps each stored row to its wrapper via the Factory, and the setter
' maps wrappers back to rows. A protected Boolean constructor forwards to the base for use by
' subclasses.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDraughtingCallout : Inherits IfcGeometricRepresentationItem

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Forwards the flag to the base; the model constructor makes the same base call before
    ''' attaching its table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(1251136)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DraughtingCallout"

    Public Property Contents As List(Of Ifc2x3Base)

        Get

            Dim list As New List(Of Ifc2x3Base)

            Dim rowList As List(Of Row)
            rowList = Me.GetReferencedRowList(1275314)

            ' A missing or empty row list gives an empty result rather than Nothing.
            If (Not (rowList Is Nothing) AndAlso rowList.Count > 0) Then

                Dim ifcBase As Ifc2x3Base

                For Each referencedRow As Row In rowList

                    ifcBase = Me.Factory.GetWrapper(referencedRow)
                    ' Every wrapper is typed Ifc2x3Base, so only Nothing wrappers are dropped
                    ' here, and order follows the stored list.
                    If (Not (ifcBase Is Nothing) AndAlso TypeOf ifcBase Is Ifc2x3Base) Then
                        list.Add(ifcBase)
                    End If

                Next

            End If

            Return list

        End Get

        Set(value As List(Of Ifc2x3Base))
            ' The whole stored list is replaced by the given wrappers' rows, so value and each
            ' item must be non-null.
            Dim rowList As New List(Of Row)
            For Each ifcBase As Ifc2x3Base In value
                rowList.Add(ifcBase.Row)
            Next
            Me.SetReferencedRowList(1275314, rowList)
        End Set

    End Property

#End Region

End Class

End Namespace
