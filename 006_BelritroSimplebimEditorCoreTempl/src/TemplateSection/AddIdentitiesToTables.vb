' Holds the template's add-identity-to-table entries as a section; the list is created with the
' instance and shared by Items and ItemsAsBase.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddIdentitiesToTables
        Inherits TemplateSectionBase

#Region " Members "

        Private m_Items As New List(Of TemplateItem.AddIdentityToTable)

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Constant True: entry contents are not checked here.
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TemplateItem.AddIdentityToTable)
            Get
                ' Live list: mutating it changes what IsEmpty and ItemsAsBase report.
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Read-only view; IEnumerable(Of T) covariance allows the AddIdentityToTable
                ' collection to be returned as base items.
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddIdentitiesToTables
            End Get
        End Property

#End Region

    End Class

End Namespace
