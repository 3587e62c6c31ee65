' Bundles model-view commands into one undoable command, which takes its model view from the
' stored undo command.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
  Public Class ModelViewCommandGroup
    Inherits ModelViewCommandBase

    Private _undo As ModelViewCommandBase
    ''' <summary>
    ''' Unlike ModelCommandGroup, this list accepts only ModelViewCommandBase items, so every member
    ''' stays at the model-view level.
    ''' </summary>
    Private _commands As List(Of ModelViewCommandBase)

    ''' <summary>
    ''' Vrací kolekci Commands.
    ''' </summary>
    Public ReadOnly Property Commands As List(Of ModelViewCommandBase)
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

    Public Overrides ReadOnly Property ModelView As ModelView
      Get
        ' Requires _undo to be set, because the group holds no model view of its own.
        Return _undo.ModelView
      End Get
    End Property
  End Class
End Namespace
