Namespace Commands

    Public Class ModelViewCommandGroup
        Inherits ModelViewCommandBase

        Dim _Undo As ModelViewCommandBase
        Dim _Commands As List(Of ModelViewCommandBase)

        ''' <summary>
        ''' The group is built as the undo of undo, so undoing the group does undo again.
        ''' </summary>
        Public Sub New(undo As ModelViewCommandBase)
            _Undo = undo
            _Commands = New List(Of ModelViewCommandBase)
        End Sub

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' List of commands to be executed.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Public ReadOnly Property Commands As List(Of ModelViewCommandBase)
            Get
                Return _Commands
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This returns Nothing until _Undo is assigned.
        ''' </summary>
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _Undo
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
            Get
                ' The view is taken from the undo command, so _Undo must be set before ModelView
                ' is read.
                Return _Undo.ModelView
            End Get
        End Property

    End Class

End Namespace
