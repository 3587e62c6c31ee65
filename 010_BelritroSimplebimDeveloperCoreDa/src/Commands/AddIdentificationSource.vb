Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  ''' Represents a command to add an externally-defined element to the semantic model
  ''' </summary>
  ''' <remarks>Same concept as a schema file in XML</remarks>
  Public NotInheritable Class AddIdentificationSource
    Inherits CubeCommandBase

    ''' <summary>
    ''' Gets the key of the source
    ''' </summary>
    Public ReadOnly Property SourceKey() As String

    ''' <summary>
    ''' Gets the name of the source
    ''' </summary>
    Public ReadOnly Property Name() As String

    ''' <summary>
    ''' Gets the reference to the source . A document URL
    ''' </summary>
    Public ReadOnly Property SourceReference() As Uri

    ''' <summary>
    ''' Gets the reference of the model which holds the definition
    ''' </summary>
    Public ReadOnly Property IdentificationReferenceBase() As Uri

    ''' <summary>
    ''' Gets the level in the semantic model where the definitions are placed
    ''' </summary>
    Public ReadOnly Property SemanticLevel() As SemanticLevel

    ''' <summary>
    ''' Determine if the command is undoable
    ''' </summary>
    ''' <returns>"true" if the command is undoable, "false" if not</returns>
    Public Overrides ReadOnly Property IsUndoable() As Boolean
      Get
        ' Adding a source cannot be reversed by this command, so no undo entry is produced.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Gets the command capable of undoing execution of the current command
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
      Get
        ' Always Nothing, to match IsUndoable returning False. Callers must not rely on an undo
        ' here.
        Return Nothing
      End Get
    End Property

  End Class

End Namespace
