' Re-creates the ungrouped row group of a parent group, optionally renames it, and records the
' group's new key against an earlier key through the row group tracker. Execute gets or adds the
' ungrouped group through ParentGroup, then builds a RemoveRowGroup for it that Undo returns. Undo
' stays Nothing until Execute reaches that step, and any exception is reported and turned into
' False.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  '''   Undoable command that adds a row to a ungrouped row group in the model.
  ''' </summary>
  Public Class AddRowUngrouped
    Inherits ModelDataCommandBase

    Private undoCommand As RemoveRowGroup

    Private columnItemKeyValue As Integer

    Private groupName As String

#Region " Properties "

    Public Overrides ReadOnly Property Model As Model
      Get
        ' Without a parent group there is no model to report.
        If Not ParentGroup Is Nothing Then
          Return ParentGroup.Model
        Else

          Return Nothing
        End If
      End Get
    End Property

    Public ReadOnly Property ParentGroup As RowGroupBase
#End Region

    ''' <summary>
    ''' Re-adds the ungrouped group of parentGroup that stood under columnItemKeyValue.
    ''' </summary>
    Friend Sub New(columnItemKeyValue As Integer, groupName As String, parentGroup As RowGroupBase)
      Me.columnItemKeyValue = columnItemKeyValue
      Me.groupName = groupName
      Me.ParentGroup = parentGroup
    End Sub

#Region " Methods "

    Friend Function Execute(rowGroupTracker As RowGroupTracker) As Boolean
      Try
        Dim ungrouped As UngroupedRowGroup = Nothing

        ' When the parent yields no ungrouped group, the command stops here with no undo command
        ' built.
        If Not ParentGroup.TryGetOrAddUngrouped(ungrouped) Then Return False

        ' A Nothing or empty name keeps the group's current name.
        If Not String.IsNullOrEmpty(groupName) Then
          ungrouped.Name = groupName
        End If

        undoCommand = New RemoveRowGroup(ungrouped, Model)

        ' Maps the old key to the group's new key, so lookups by the old key find this group.
        rowGroupTracker.AddReplacedKey(columnItemKeyValue, ungrouped.KeyValue)

        Return True

      Catch ex As Exception
        Application.ReportError(My.Resources.TraceMessage_CouldNotAddRowToModel, ex)

        Return False
      End Try
    End Function

    ''' <summary>
    ''' Checks if command is undoable.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        Return undoCommand
      End Get
    End Property
#End Region

  End Class

End Namespace
