Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  '''   Undoable command that adds a row to a model table in the model.
  ''' </summary>
  Public Class AddRowToModelTable
    Inherits ModelDataCommandBase

    Private undoCommand As RemoveRowFromModelTable

#Region " Properties "

    Public Overrides ReadOnly Property Model As Model
      Get
        ' Table must be set, or reading Model throws.
        Return Table.Model
      End Get
    End Property

    Public ReadOnly Property Table As Table

    Friend ReadOnly Property ColumnItemKeyValue As Integer

    Friend Sub SetTable(value As Table)
      _Table = value
    End Sub

#End Region

    ''' <summary>
    ''' columnItemKeyValue is the key value of the row the new row stands for (the row an undone
    ''' removal took away); the new row's key is recorded against it.
    ''' </summary>
    Public Sub New(table As Table, columnItemKeyValue As Integer)
      Me.Table = table
      Me.ColumnItemKeyValue = columnItemKeyValue
    End Sub

#Region " Methods "

    Friend Function Execute(rowTracker As RowTracker) As Boolean
      Dim row As DataModel.Row

      row = Table.Rows.Add()

      ' Undo removes only the row from the table.
      undoCommand = New RemoveRowFromModelTable(row)

      ' Add row key to column item
      rowTracker.AddReplacedKey(ColumnItemKeyValue, row.KeyValue)

      ' There is no error handling here. Exceptions from Rows.Add or the cube propagate to the
      ' caller.
      Return True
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
