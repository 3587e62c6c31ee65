' Wraps a styled item row and exposes its item, its list of style assignments and its name as
' typed properties. Each property reads and writes referenced rows or values by column name, and
' wrappers for referenced rows come from Factory.GetWrapper, filtered by TryCast.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStyledItem
    Inherits IfcRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Builds a wrapper for a new entry: the dummy base constructor runs first, then the model's
    ''' styled item table is attached.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.StyledItem)
        Me.SetTable(table, False)
    End Sub

    Public Property Item() As IfcRepresentationItem
        Get
            ' Yields Nothing when the referenced row's wrapper is not an IfcRepresentationItem.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Item")), IfcRepresentationItem)
        End Get
        Set(ByVal value As IfcRepresentationItem)
            ' Nothing clears the reference.
            Me.SetReferencedRow("Item", If(value Is Nothing, Nothing, value.Row))
        End Set
    End Property
    Public Property Styles() As List(Of IfcPresentationStyleAssignment)
        Get
            ' A fresh list is built on each read, so adding to or removing from the returned list
            ' leaves the stored references unchanged; assign a whole list to change them.
            Dim styleList As New List(Of IfcPresentationStyleAssignment)
            Dim relationshipList As List(Of Row) = Me.GetReferencedRowList("Styles")
            If Not relationshipList Is Nothing AndAlso relationshipList.Count > 0 Then
                For Each relationship As Row In relationshipList
                    Dim relationshipObject As IfcPresentationStyleAssignment = TryCast(Factory.GetWrapper(relationship), IfcPresentationStyleAssignment)
                    If Not relationshipObject Is Nothing Then styleList.Add(relationshipObject)
                Next
            End If
            Return styleList
        End Get
        Set(ByVal value As List(Of IfcPresentationStyleAssignment))
            Dim rowList As New List(Of Row)
            For Each styleAssignment In value
                rowList.Add(styleAssignment.Row)
            Next
            Me.SetReferencedRowList("Styles", rowList)
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.GetStringValue("Name")
        End Get
        Set(ByVal value As String)
            Me.SetStringValueIfChanged("Name", value)
        End Set
    End Property

End Class
End Namespace
