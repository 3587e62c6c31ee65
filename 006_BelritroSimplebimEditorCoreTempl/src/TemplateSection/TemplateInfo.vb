' Template section for a template's descriptive entries, such as name, author, key, group and
' version, stored one per key. AddItem overwrites any earlier value for the same key. Unlike
' ModelLicense, validity depends on content. Name, Key, Group and Version must all be present,
' while the other keys are optional.
Imports System.Xml.Serialization


Namespace TemplateSection

    Public NotInheritable Class TemplateInfo
        Inherits TemplateSectionBase

        ''' <summary>
        ''' Starts at 1 like the ModelLicense keys. ReadOnly is bracketed because it is a Visual
        ''' Basic keyword.
        ''' </summary>
        Public Enum Keys
            Name = 1
            Description
            Author
            Key
            Group
            Version
            Startup
            [ReadOnly]
            Link
        End Enum

        Private m_Items As New Dictionary(Of Keys, TemplateItem.TemplateInfo)

        Public Sub AddItem(key As Keys, value As String)
            If m_Items.ContainsKey(key) Then
                m_Items(key) = New TemplateItem.TemplateInfo(key, value)
            Else
                m_Items.Add(key, New TemplateItem.TemplateInfo(key, value))
            End If

        End Sub

        Public ReadOnly Property Items As Dictionary(Of Keys, TemplateItem.TemplateInfo)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Example: entries for Name, Key and Version but none for Group give False. Only
                ' the presence of a key is checked, so an entry with an empty string still counts.
                If m_Items.ContainsKey(Keys.Group) AndAlso m_Items.ContainsKey(Keys.Version) AndAlso m_Items.ContainsKey(Keys.Key) AndAlso m_Items.ContainsKey(Keys.Name) Then
                    Return True
                Else
                    Return False
                End If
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
                For Each itm As KeyValuePair(Of Keys, TemplateItem.TemplateInfo) In m_Items
                    result.Add(itm.Value)
                Next
                ' A read-only wrapper over a freshly built list, so callers cannot add entries
                ' through it.
                Return result.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.TemplateInfo
            End Get
        End Property

    End Class

End Namespace
