' Holds a template's application-configuration entries as a section, editable through Items and
' read-only to the base class through ItemsAsBase.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    ''' <summary>
    ''' Class ApplicationConfigurations.
    ''' </summary>
    Public NotInheritable Class ApplicationConfigurations
        Inherits TemplateSectionBase

#Region " Members "

        ''' <summary>
        ''' Initialised with the instance and has no setter in this class, so Items keeps returning
        ''' this same list.
        ''' </summary>
        Private m_Items As New List(Of TemplateItem.ApplicationConfiguration)

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Always True, so this section's validity depends neither on how many entries
                ' there are nor on what they contain.
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TemplateItem.ApplicationConfiguration)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.ApplicationConfiguration
            End Get
        End Property

#End Region

    End Class

End Namespace
