' Template section holding model licence entries, at most one per key, each built as a
' TemplateItem.ModelLicense from a key and a string. AddItem replaces an existing entry for the
' same key rather than adding a second one, so the last value written wins. The section is empty
' only when it has no entries and always reports itself valid. ItemsAsBase exposes the entries as
' base items for code that handles any section type.
Imports System.Xml.Serialization


Namespace TemplateSection

    Public Class ModelLicense
        Inherits TemplateSectionBase

        ''' <summary>
        ''' Numbering starts at 1, so the enum's default value 0 matches no named key.
        ''' </summary>
        Public Enum Keys
            AuthorizedUses = 1
            AuthorizedUseContext
            AuthorizedUsers
            Contract
            ValidityPeriod
        End Enum

        Private m_Items As New Dictionary(Of Keys, TemplateItem.ModelLicense)

        Public Sub AddItem(key As Keys, value As String)
            If m_Items.ContainsKey(key) Then
                m_Items(key) = New TemplateItem.ModelLicense(key, value)
            Else
                m_Items.Add(key, New TemplateItem.ModelLicense(key, value))
            End If
        End Sub

        Public ReadOnly Property Items As Dictionary(Of Keys, TemplateItem.ModelLicense)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                Dim result As New List(Of TemplateItem.TemplateItemBase)
                For Each itm As KeyValuePair(Of Keys, TemplateItem.ModelLicense) In m_Items
                    result.Add(itm.Value)
                Next
                ' A new list is built on each read, so entries added later do not appear in a list
                ' already returned.
                Return result.AsReadOnly
            End Get
        End Property


        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.ModelLicense
            End Get
        End Property

    End Class

End Namespace
