Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  ''' Represents a command to add classification definition to the semantic model
  ''' </summary>
  Public NotInheritable Class AddIdentity
    Inherits CubeCommandBase

    ''' <summary>
    ''' Gets if the classification is semantic or not
    ''' </summary>
    Public ReadOnly Property IsSemantic() As Boolean
      Get
        ' Semantic status comes only from having a Source. No separate flag is stored, so setting
        ' Source alone decides it.
        Return Source IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Gets the key of the classification according to the level source
    ''' </summary>
    Public ReadOnly Property SourceKeyValue() As String

    ''' <summary>
    ''' Gets the name of the classification
    ''' </summary>
    Public ReadOnly Property Name() As String

    ''' <summary>
    ''' Gets the description of the classification
    ''' </summary>
    Public ReadOnly Property Description() As String

    ''' <summary>
    ''' Gets the source of the classifictation if any
    ''' </summary>
    Public ReadOnly Property Source() As IdentificationSource

    ''' <summary>
    ''' Gets the definition reference defined by the source and the key
    ''' </summary>
    Public ReadOnly Property DefinitionReference() As String

    ''' <summary>
    ''' Determine if the command is undoable
    ''' </summary>
    ''' <returns>"true" if the command is undoable, "false" if not</returns>
    Public Overrides ReadOnly Property IsUndoable() As Boolean
      Get
        ' An added identity cannot be reversed by this command, so no undo entry is produced.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Gets the command capable of undoing execution of the current command
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
      Get
        ' Always Nothing, to match IsUndoable returning False.
        Return Nothing
      End Get
    End Property

  End Class

End Namespace
