' Declares three cube commands that carry the data for creating an identity, attaching a key/value
' metadata entry to an identity, and registering an identification source. Each one only holds
' values, which are set once in its constructor and exposed through read-only properties. None of
' them can be undone, so every one reports IsUndoable as False and Undo as Nothing.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Commands

    Public NotInheritable Class AddIdentity
        Inherits CubeCommandBase


        ''' <summary>
        ''' Empty strings are rejected so that Nothing is the only way to say a text value is
        ''' absent. Source and DefinitionReference are not checked.
        ''' </summary>
        ''' <summary>A plain (non-semantic) identity: no source, no definition reference.</summary>
        Public Sub New(sourceKeyValue As String, name As String, description As String)
            ' Delegates to the full constructor, so the same empty-string checks apply to these
            ' three values.
            Me.New(sourceKeyValue, name, description, Nothing, Nothing)
        End Sub

        Public Sub New(sourceKeyValue As String, name As String, description As String, source As IdentificationSource, definitionReference As String)

            ' All checks run before any property is assigned, so a throw leaves no partly set
            ' command. When several arguments are empty, the source key value is checked first and
            ' decides the message.
            If sourceKeyValue IsNot Nothing AndAlso sourceKeyValue.Length = 0 Then
                Throw New ArgumentException("Source key value must not be an empty string. Use Nothing for an empty value")
            End If
            If name IsNot Nothing AndAlso name.Length = 0 Then
                Throw New ArgumentException("Name must not be an empty string. Use Nothing for an empty value")
            End If
            If description IsNot Nothing AndAlso description.Length = 0 Then
                Throw New ArgumentException("Description must not be an empty string. Use Nothing for an empty value")
            End If

            Me.SourceKeyValue = sourceKeyValue
            Me.Name = name
            Me.Description = description
            Me.Source = source
            Me.DefinitionReference = definitionReference

        End Sub


        ''' <summary>
        ''' Only the source matters here, so an identity with a definition reference but no source
        ''' is still not semantic.
        ''' </summary>
        Public ReadOnly Property IsSemantic As Boolean
            Get
                Return Source IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SourceKeyValue As String


        Public ReadOnly Property Name As String


        Public ReadOnly Property Description As String


        Public ReadOnly Property Source As IdentificationSource


        Public ReadOnly Property DefinitionReference As String


        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Nothing
            End Get
        End Property

    End Class

    Public NotInheritable Class AddIdentityMetadata
        Inherits CubeCommandBase


        ''' <summary>
        ''' Unlike AddIdentity, the arguments are stored without checks, so both empty strings and
        ''' Nothing are accepted.
        ''' </summary>
        Public Sub New(identity As IdentityBase, key As String, value As String)
            Me.Identity = identity
            Me.Key = key
            Me.Value = value
        End Sub

        Public ReadOnly Property Identity As IdentityBase
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As String

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Nothing
            End Get
        End Property

    End Class


    Public NotInheritable Class AddIdentificationSource
        Inherits CubeCommandBase

        ''' <summary>
        ''' As with AddIdentityMetadata, every argument is stored as given with no validation, so
        ''' the strings and either Uri may be Nothing.
        ''' </summary>
        Public Sub New(sourceKey As String, name As String, sourceReference As Uri, identificationReferenceBase As Uri, semanticLevel As Identification.SemanticLevel)
            Me.SourceKey = sourceKey
            Me.Name = name
            Me.SourceReference = sourceReference
            Me.IdentificationReferenceBase = identificationReferenceBase
            Me.SemanticLevel = semanticLevel
        End Sub

        Public ReadOnly Property SourceKey As String


        Public ReadOnly Property Name As String


        Public ReadOnly Property SourceReference As Uri


        Public ReadOnly Property IdentificationReferenceBase As Uri


        Public ReadOnly Property SemanticLevel As Identification.SemanticLevel


        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
