' Shared base for the cube-identity sections: it owns one list of AddIdentityToCubeBase items and
' implements emptiness, validity and item access, leaving each subclass to name its SectionType.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public MustInherit Class AddIdentitiesToCubeBase
        Inherits TemplateSectionBase

#Region " Members "

        ''' <summary>
        ''' Typed to the item base class, so one list can hold any AddIdentityToCubeBase subtype
        ''' whichever subclass owns it.
        ''' </summary>
        Private m_Items As New List(Of TemplateItem.AddIdentityToCubeBase)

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

        Public ReadOnly Property Items As List(Of TemplateItem.AddIdentityToCubeBase)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                Return m_Items.AsReadOnly
            End Get
        End Property

#End Region

    End Class

End Namespace
