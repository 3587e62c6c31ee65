' Holds the template's add-group-category entries as one section, with Items for editing the list
' and ItemsAsBase for the base class to read it.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddGroupCategories
        Inherits TemplateSectionBase

#Region " Members "

        Private m_Items As New List(Of TemplateItem.AddGroupCategory)

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Returns True regardless of the entries, so this section is never reported
                ' invalid, even when empty.
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TemplateItem.AddGroupCategory)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' A read-only wrapper over m_Items, not a snapshot, so it reflects later changes
                ' made through Items.
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddGroupCategories
            End Get
        End Property

#End Region

#Region " Methods "


#End Region

    End Class

End Namespace
