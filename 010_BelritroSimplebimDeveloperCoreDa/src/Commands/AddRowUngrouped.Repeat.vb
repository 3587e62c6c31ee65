' Gets or creates the ungrouped row group under a parent group, may name it, and records its key
' at this command's position in the command register. The undo step is a RemoveRowGroup for that
' group. It is created only when Execute succeeds, so Undo stays Nothing after a failed Execute or
' before any Execute. Exceptions are reported through Application and turned into a False result.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
''' <summary>A command that adds a row to the ungrouped rows of a group.</summary>
Public Class AddRowUngrouped : Inherits ModelDataCommandBase

#Region "Initialization"

    Private ParentNode As DataModel.RowGroupBase
    Private UndoCommand As RemoveRowGroup
    Private Position As Integer
    Private Name As String
#End Region

#Region "Properties"

    ''' <summary>Gets the model the object belongs to.</summary>
    Public Overrides ReadOnly Property Model As Model
        Get
            ' With no parent group there is no model to return, so this gives Nothing instead of
            ' dereferencing a null parent.
            If ParentNode Is Nothing Then
                Return Nothing
            Else
                Return ParentNode.Model
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>Gets the parent group of the rows to add.</summary>
    Public ReadOnly Property ParentGroup As RowGroupBase
        Get
            Return ParentNode
        End Get
    End Property

    Friend Function Execute(ByVal commandRegister As ICommandRegistration) As Boolean
        Try
            Dim ug As UngroupedRowGroup = Nothing
            ' When this returns False, the command registers nothing and creates no undo command.
            If ParentNode.TryGetOrAddUngrouped(ug) Then
                ' A null or empty Name leaves the group's current name unchanged.
                If Not String.IsNullOrEmpty(Name) Then ug.Name = Name
                UndoCommand = New RemoveRowGroup(ug, Me.Model)
                commandRegister.InsertRowAt(Position, ug.KeyValue)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' The error is reported and not rethrown, so the caller sees only the False result.
            Application.ReportError(My.Resources.MESSAGES.E_EXECUTE_COMMAND, ex)
            Return False
        End Try
    End Function

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return UndoCommand
        End Get
    End Property
#End Region

End Class
End Namespace
