' Collects add-identity-to-column entries for a template and reports them to the base section
' class, which sees them only as TemplateItemBase items.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddIdentitiesToColumns
        Inherits TemplateSectionBase

#Region " Members "

        ''' <summary>
        ''' Starts empty with each instance, so IsEmpty is True until a caller adds to Items.
        ''' </summary>
        Private m_Items As New List(Of TemplateItem.AddIdentityToColumn)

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

        Public ReadOnly Property Items As List(Of TemplateItem.AddIdentityToColumn)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Casting this back to List fails because AsReadOnly returns a ReadOnlyCollection
                ' wrapper; edits must go through Items.
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddIdentitiesToColumns
            End Get
        End Property

#End Region

    End Class

End Namespace
