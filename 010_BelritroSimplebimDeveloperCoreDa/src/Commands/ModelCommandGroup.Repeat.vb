' Bundles several commands into one model-level command; CopyValuesBase builds one as its undo and
' appends its steps through Commands.
Namespace Commands
  Public Class ModelCommandGroup
    Inherits ModelCommandBase

    Private _undo As ModelCommandBase
    ''' <summary>
    ''' Typed as CommandBase, so commands of any level can be placed in this group.
    ''' </summary>
    Private _commands As List(Of CommandBase)

    ''' <summary>
    ''' Vrací kolekci Commands.
    ''' </summary>
    Public ReadOnly Property Commands As List(Of CommandBase)
      Get
        Return _commands
      End Get
    End Property

    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        Return _undo
      End Get
    End Property
  End Class
End Namespace
