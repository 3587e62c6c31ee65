Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace Commands

  ''' <summary>
  ''' Command that clears the metadata (items) of the identity.
  ''' </summary>
  Public NotInheritable Class ClearIdentityMetadata
    Inherits CubeCommandBase

#Region " Properties "

    ''' <summary>
    ''' Identity object to clear the metadata from.
    ''' </summary>
    Public ReadOnly Property Identity As IdentityBase

    Public Sub New(ByVal identity As IdentityBase)
        Me.Identity = identity
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Checks if command is undoable.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        ' Clearing metadata cannot be reversed, so the cleared items are lost.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Always Nothing, consistent with IsUndoable being False.
    ''' </summary>
    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        Return Nothing
      End Get
    End Property

#End Region

  End Class

End Namespace
