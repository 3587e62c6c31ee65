Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  ''' Represents a command to add new metadata to the current version
  ''' </summary>
  ''' <remarks>It can be used to properly handle metadata updates in the version of the semantic model without breaking the referential transparency</remarks>
  Public NotInheritable Class AddIdentityMetadata
    Inherits CubeCommandBase

    ''' <summary>
    ''' Gets the identity parent of the added annotation
    ''' </summary>
    Public ReadOnly Property Identity() As IdentityBase

    ''' <summary>
    ''' Gets the key of the annotation added
    ''' </summary>
    Public ReadOnly Property Key() As String

    ''' <summary>
    ''' Gets the value of the annotation added
    ''' </summary>
    Public ReadOnly Property Value() As String

    ''' <summary>
    ''' Metadata additions are one-way, and this command produces no undo entry.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Always Nothing, to match IsUndoable returning False.
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
      Get
        Return Nothing
      End Get
    End Property

  End Class

End Namespace
