' Keeps the add-identity-source-to-cube entries of a template in one list and exposes it twice:
' mutable through Items, read-only to the base class through ItemsAsBase.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddIdentitySourcesToCube
        Inherits TemplateSectionBase

#Region " Members "

        Private m_Items As New List(Of TemplateItem.AddIdentitySourceToCube)

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Checks the shared list directly, so an empty section is one whose caller has
                ' added nothing to Items.
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TemplateItem.AddIdentitySourceToCube)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Wraps the same list rather than copying it, so later additions appear here.
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddIdentitySourcesToCube
            End Get
        End Property

#End Region

    End Class

End Namespace
