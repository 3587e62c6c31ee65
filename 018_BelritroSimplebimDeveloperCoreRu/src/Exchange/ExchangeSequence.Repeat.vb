Imports System.Drawing

Namespace Exchange
    ''' <summary>
    ''' represents the functionality needed to export or import a defined sequence of data
    ''' </summary>
    Public MustInherit Class ExchangeSequence
        Private ReadOnly m_SequenceGuid As Guid
        Private m_Name As String
        Private m_Description As String
        Private m_Image As Image
        Private m_Tooltip As String

        ''' <summary>
        ''' Only subclasses can construct a sequence. The identifier is fixed here and cannot change
        ''' afterwards, unlike the display properties below.
        ''' </summary>
        Protected Sub New(sequenceGuid As Guid)
            Me.m_SequenceGuid = sequenceGuid
        End Sub

        Public ReadOnly Property SequenceGuid As Guid
            Get
                Return Me.m_SequenceGuid
            End Get
        End Property

        ''' <summary>
        ''' Name, Description, Image and Tooltip can be set freely and are never checked, so any of
        ''' them may be Nothing when read.
        ''' </summary>
        Public Property Name() As String
            Get
                Return Me.m_Name
            End Get
            Set(ByVal value As String)
                Me.m_Name = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.m_Description
            End Get

            Set(ByVal value As String)
                Me.m_Description = value
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return Me.m_Image
            End Get

            Set(ByVal value As Image)
                ' Stores only the reference; this class never disposes the image.
                Me.m_Image = value
            End Set
        End Property

        ''' <summary>
        ''' The tooltip is the help line that appears in the screen if this sequence is being one of the active sequences ready to export or import.
        ''' </summary>
        Public Property Tooltip() As String
            Get
                Return Me.m_Tooltip
            End Get

            Set(ByVal value As String)
                Me.m_Tooltip = value
            End Set
        End Property
    End Class
End Namespace
