' Holds the shared identity data for identification groups: an integer key, a source key, a name,
' a semantic level and two optional URIs. The key starts at -1 unless a constructor supplies one,
' and code in the same assembly can reassign it later through the Friend Key property. Dispose
' clears only the two URIs and sets a flag. After that, the URI getters throw, while the other
' properties stay readable.
Namespace Identification

    Public MustInherit Class IdentificationGroupBase
        Implements IDisposable

        Private ReadOnly _sourceKey, _name As String
        Private ReadOnly _semanticLevel As SemanticLevel
        Private _sourceReference, _definitionReferenceBase As Uri
        ''' <summary>
        ''' The only mutable identity field. It drives GetHashCode, so it should be settled before
        ''' the instance goes into any hash-based collection.
        ''' </summary>
        Private _key As Integer
        Private _disposed As Boolean

        ''' <summary>
        ''' Creates a new instance of the <see cref="IdentificationGroupBase"/>.
        ''' </summary>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="semanticLevel"></param>
        ''' <param name="sourceReference"></param>
        ''' <param name="definitionReferenceBase"></param>
        Friend Sub New(ByVal sourceKey As String,
                       ByVal name As String,
                       ByVal semanticLevel As SemanticLevel,
                       ByVal sourceReference As Uri,
                       ByVal definitionReferenceBase As Uri)
            ' -1 marks a group that has no assigned key yet. IdentificationSchema.SetIds can
            ' assign one later through the Key setter.
            _key = -1
            _sourceKey = sourceKey
            _name = name
            _semanticLevel = semanticLevel
            _sourceReference = sourceReference
            _definitionReferenceBase = definitionReferenceBase
        End Sub

        ''' <summary>
        ''' Creates a new instance of the <see cref="IdentificationGroupBase"/>.
        ''' </summary>
        ''' <param name="keyValue"></param>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="semanticLevel"></param>
        ''' <param name="sourceReference"></param>
        ''' <param name="definitionReferenceBase"></param>
        Friend Sub New(ByVal keyValue As Integer,
                       ByVal sourceKey As String,
                       ByVal name As String,
                       ByVal semanticLevel As SemanticLevel,
                       ByVal sourceReference As Uri,
                       ByVal definitionReferenceBase As Uri)
            _key = keyValue
            _sourceKey = sourceKey
            _name = name
            _semanticLevel = semanticLevel
            _sourceReference = sourceReference
            _definitionReferenceBase = definitionReferenceBase
        End Sub

        ''' <summary>
        ''' Friend, so callers outside the assembly cannot change the key that equality, ordering
        ''' and hashing in derived classes rely on.
        ''' </summary>
        Friend Property Key As Integer
            Get
                Return _key
            End Get
            Set(ByVal value As Integer)
                _key = value
            End Set
        End Property

        Public ReadOnly Property SourceKey As String
            Get
                Return _sourceKey
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property SemanticLevel As SemanticLevel
            Get
                Return _semanticLevel
            End Get
        End Property

        ''' <summary>
        ''' Never throws, even after Dispose. Once disposed it returns False, because Dispose sets
        ''' the field to Nothing.
        ''' </summary>
        Public ReadOnly Property HasSourceReference As Boolean
            Get
                Return _sourceReference IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SourceReference As Uri
            Get
                ' Throws ObjectDisposedException after Dispose instead of returning the cleared
                ' value.
                ThrowIfDisposed()
                Return _sourceReference
            End Get
        End Property

        Public ReadOnly Property HasDefinitionReferenceBase As Boolean
            Get
                Return _definitionReferenceBase IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property DefinitionReferenceBase As Uri
            Get
                ThrowIfDisposed()
                Return _definitionReferenceBase
            End Get
        End Property

        ''' <summary>
        ''' The hash follows the current Key. For example, a group built with the first constructor
        ''' hashes to -1 until its key is reassigned.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Key.GetHashCode
        End Function

#Region "Disposable pattern"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Calling it again does nothing because of the IsDisposed check. SourceKey, Name,
        ''' SemanticLevel and Key keep their values.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            If Not IsDisposed Then
                _sourceReference = Nothing
                _definitionReferenceBase = Nothing
                _disposed = True
            End If

        End Sub

        Private Sub ThrowIfDisposed()

            If IsDisposed Then
                ' The message uses the runtime type, so a disposed IdentificationSchema reports
                ' its own full type name rather than the base class name.
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If

        End Sub

#End Region

    End Class
End Namespace
