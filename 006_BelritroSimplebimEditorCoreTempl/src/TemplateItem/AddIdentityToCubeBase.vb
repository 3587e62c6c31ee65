' Holds the fields shared by identities that are added to the cube, and decides whether an
' identity is complete enough to use. The constructor turns empty optional texts into Nothing, and
' subclasses fill the metadata list or extend IsValid.
Namespace TemplateItem
    Public MustInherit Class AddIdentityToCubeBase
        Inherits CubeItemBase

        Public Property IdentitySourceKey As String
        ''' <summary>
        ''' True only when a source key is given; a Nothing or empty key marks the identity as
        ''' non-semantic.
        ''' </summary>
        Public ReadOnly Property IsSemanticIdentity As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.IdentitySourceKey)
            End Get
        End Property

        Public Property IdentityKey As String

        Public Property Name As String
        Public Property Description As String

        Public Property Reference As String
        Public ReadOnly Property Metadata As List(Of MetadataItem)

        ''' <summary>
        ''' Only the key and name are required; description and reference may be Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.IdentityKey) AndAlso Not String.IsNullOrEmpty(Me.Name)
            End Get
        End Property

        Protected Sub New(identitySourceKey As String, identityKey As String, name As String, description As String, reference As String)
            Me.IdentitySourceKey = identitySourceKey
            Me.IdentityKey = identityKey
            Me.Name = name
            ' An empty cell is kept as Nothing: the cube's identity commands refuse empty texts.
            Me.Description = If(String.IsNullOrEmpty(description), Nothing, description)
            Me.Reference = If(String.IsNullOrEmpty(reference), Nothing, reference)
            _Metadata = New List(Of MetadataItem)
        End Sub
    End Class
End Namespace
