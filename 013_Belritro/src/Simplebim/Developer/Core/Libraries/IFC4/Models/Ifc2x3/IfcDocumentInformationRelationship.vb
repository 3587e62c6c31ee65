' Wraps a data-cube row as a relationship that links one relating document information record to a
' list of related ones, plus a relationship type string. An instance either wraps an existing row
' or, given a model, attaches that model's table for this entity. Reads pass referenced rows
' through the Factory to get typed wrappers back. Writes store the underlying Row of each wrapper
' under the property's numeric attribute key. Getters give Nothing, or an empty list, when the
' stored reference is missing or wraps another type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDocumentInformationRelationship : Inherits Ifc2x3Base

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' No MyBase call appears here, so Ifc2x3Base's parameterless constructor runs before the table
    ''' is attached.
    ''' </summary>
    Public Sub New(model As Model)

        Dim todsTable As Table

        todsTable = model.Tables(926722)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DocumentInformationRelationship"

    Public Property RelatingDocument As IfcDocumentInformation

        Get

            Dim referencedDocumentInformation As Ifc2x3Base

            ' The referenced row goes through Factory.GetWrapper, so the caller gets a typed
            ' wrapper rather than a raw Row.
            referencedDocumentInformation = Me.Factory.GetWrapper(Me.GetReferencedRow(926808))

            If (Not (referencedDocumentInformation Is Nothing) AndAlso TypeOf referencedDocumentInformation Is IfcDocumentInformation) Then
                Return DirectCast(referencedDocumentInformation, IfcDocumentInformation)
            Else
                Return Nothing
            End If

        End Get

        Set(value As IfcDocumentInformation)
            ' Only value.Row is stored, so value must not be Nothing.
            Me.SetReferencedRow(926808, value.Row)
        End Set

    End Property

    Public Property RelatedDocuments As List(Of IfcDocumentInformation)

        Get

            Dim list As New List(Of IfcDocumentInformation)

            Dim rowList As List(Of Row)
            rowList = Me.GetReferencedRowList(926928)

            ' A missing or empty row list falls through to the empty list, so the getter never
            ' returns Nothing.
            If (Not (rowList Is Nothing) AndAlso rowList.Count > 0) Then

                Dim ifcBase As Ifc2x3Base
                Dim documentInformation As IfcDocumentInformation

                ' Wrappers that are Nothing or not IfcDocumentInformation are skipped. Three
                ' stored rows with one of another type therefore give a two-item list, kept in
                ' stored order.
                For Each referencedRow As Row In rowList

                    ifcBase = Me.Factory.GetWrapper(referencedRow)
                    If (Not (ifcBase Is Nothing) AndAlso TypeOf ifcBase Is IfcDocumentInformation) Then
                        documentInformation = DirectCast(ifcBase, IfcDocumentInformation)
                        list.Add(documentInformation)
                    End If

                Next

            End If

            Return list

        End Get

        Set(value As List(Of IfcDocumentInformation))
            ' The stored list is replaced as a whole by the rows of the given wrappers, in order,
            ' so value and each item must be non-null.
            Dim rowList As New List(Of Row)
            For Each documentInformation As IfcDocumentInformation In value
                rowList.Add(documentInformation.Row)
            Next
            Me.SetReferencedRowList(926928, rowList)
        End Set

    End Property

    Public Property RelationshipType As String
        Get
            Return Me.GetStringValue(927048)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(927048, value)
        End Set
    End Property

#End Region

End Class

End Namespace
