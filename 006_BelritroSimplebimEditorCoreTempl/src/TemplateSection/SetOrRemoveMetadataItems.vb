' Holds set-or-remove metadata entries for a template as one section, exposing the list through
' Items and ItemsAsBase.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class SetOrRemoveMetadataItems
        Inherits TemplateSectionBase

#Region " Members "

        Private m_Items As New List(Of TemplateItem.SetOrRemoveMetadataItem)

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TemplateItem.SetOrRemoveMetadataItem)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Returns the list itself, without the AsReadOnly wrapper the other sections use,
                ' so a caller holding the base enumerable can cast it back to List and change the
                ' entries.
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' Reports AddMetadataToIdentitiesInCube, so code that dispatches on SectionType
                ' handles this section under that value.
                Return TemplateSections.AddMetadataToIdentitiesInCube
            End Get
        End Property

#End Region

    End Class

End Namespace
