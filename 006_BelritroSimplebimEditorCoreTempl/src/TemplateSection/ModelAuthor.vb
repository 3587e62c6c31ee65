' Collects a template's model author details as one text value per key and exposes them to the
' shared section logic as template items. AddItem fills the keyed dictionary and IsEmpty checks
' it. ItemsAsBase rebuilds a list of the values on each read for the base class counts.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public Class ModelAuthor
    Inherits TemplateSectionBase
    Enum Keys
        AuthorName = 1
        AuthorAddress
        AuthorEmail
        AuthorPhone
    End Enum

    ''' <summary>
    ''' A repeated key overwrites the earlier value instead of adding a second entry.
    ''' </summary>
    Public Sub AddItem(key As Keys, value As String)
        If _Items.ContainsKey(key) Then
            _Items(key) = New TemplateItem.ModelAuthor(key, value)
            Return
        End If

        _Items.Add(key, New TemplateItem.ModelAuthor(key, value))
    End Sub

    Private _Items As New Dictionary(Of Keys, TemplateItem.ModelAuthor)
    Public ReadOnly Property Items As Dictionary(Of Keys, TemplateItem.ModelAuthor)
        Get
            Return _Items
        End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return _Items.Count = 0
        End Get
    End Property

    Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
        Get
            ' A new list is built on every read, so callers cannot add or remove dictionary
            ' entries through the returned sequence.
            Dim itemsAsBaseList = New List(Of TemplateItemBase)

            For Each item In _Items
                itemsAsBaseList.Add(item.Value)
            Next

            Return itemsAsBaseList.AsReadOnly().AsEnumerable
        End Get
    End Property

    Public Overrides ReadOnly Property SectionType As TemplateSections
        Get
            Return TemplateSections.ModelAuthor
        End Get
    End Property
End Class
End Namespace
