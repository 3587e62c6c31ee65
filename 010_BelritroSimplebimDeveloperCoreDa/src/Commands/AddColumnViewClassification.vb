Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

  ''' <summary>
  ''' Adds classification to a column
  ''' </summary>
  Public Class AddColumnViewClassification
    Inherits ModelViewCommandBase

    ''' <summary>
    ''' Gets the model view related to the command
    ''' </summary>
    ''' <returns>The model view it modifies</returns>
    Public Overrides ReadOnly Property ModelView() As ModelView
      Get
        ' Precedence is Column first, then AllColumns, then the Columns list, so a set Column
        ' overrides the other two targets.
        If SingleColumn Then
          Return Column.Table.ModelView
        ElseIf AllColumns Then
          Return Table.ModelView
        ElseIf Columns.Count <> 0 Then
          ' The first column's table decides the model view. The other columns in the list are not
          ' checked.
          Return Columns.First.Table.ModelView
        Else
          ' Nothing here makes HandleCommand reject the command before any grouping is done.
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the table where the classification is to be added
    ''' </summary>
    Public ReadOnly Property Table() As TableView

    ''' <summary>
    ''' Determine if classification is to be added to all columns or only to the one selected
    ''' </summary>
    Public ReadOnly Property AllColumns() As Boolean

    ''' <summary>
    ''' Determine if classification is to be added to only one column or to all
    ''' </summary>
    Public ReadOnly Property SingleColumn() As Boolean
      Get
        Return (Column IsNot Nothing)
      End Get
    End Property

    ''' <summary>
    ''' Gets the columns where the classification is to be added
    ''' </summary>
    Public ReadOnly Property Columns() As ColumnViewCollection

    ''' <summary>
    ''' Gets the column where the classification is to be added
    ''' </summary>
    Public ReadOnly Property Column() As ColumnView

    ''' <summary>
    ''' Gets the new classification definition
    ''' </summary>
    Public ReadOnly Property Classification() As ClassificationBase

    ''' <summary>
    ''' Determine if the command is undoable
    ''' </summary>
    ''' <returns>"true" if the command is undoable, "false" if not</returns>
    Public Overrides ReadOnly Property IsUndoable() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Set by HandleCommand. It holds only the columns that actually received the classification,
    ''' not every targeted one.
    ''' </summary>
    Private _undo As RemoveColumnViewClassification
    ''' <summary>
    ''' Gets the command capable of undoing execution of the current command
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
      Get
        Return _undo
      End Get
    End Property

    ''' <summary>
    ''' Handles the command
    ''' </summary>
    ''' <returns>"true" if the command was accepted, "false" if not</returns>
    ''' <remarks>Modifies the model</remarks>
    Friend Function HandleCommand() As Boolean
      Dim tableColumns As ColumnViewCollection = Nothing
      Dim columnsByTable As Dictionary(Of TableView, ColumnViewCollection) = Nothing
      Dim targetTable As TableView = Nothing

      'Check that the command targets a model view
      If ModelView Is Nothing Then
        ' Clearing the undo means a command with no model view exposes no undo.
        _undo = Nothing
        Return False
      End If

      'Get targeted columns
      Dim targetColumns As ColumnViewCollection
      Dim singleTable As Boolean
      If SingleColumn Then
        targetColumns = New ColumnViewCollection(Column)
        singleTable = True
        targetTable = Column.Table
      ElseIf AllColumns Then
        targetColumns = New ColumnViewCollection(Table.InScopeColumns)
        singleTable = True
        targetTable = Table
      Else
        ' The caller's collection is used as is, not copied.
        targetColumns = Columns

        'Group the columns by their table
        columnsByTable = New Dictionary(Of TableView, ColumnViewCollection)
        For Each colView In targetColumns
          ' On a hit, TryGetValue fills tableColumns. On a miss, a new group is registered so
          ' later columns of the same table join it. For example, A1, A2 and B1 give A→{A1,A2} and
          ' B→{B1}.
          If Not columnsByTable.TryGetValue(colView.Table, tableColumns) Then
            tableColumns = New ColumnViewCollection()
            columnsByTable.Add(colView.Table, tableColumns)
          End If
          tableColumns.Add(colView)
        Next colView

        'Check if all columns are in the same table
        singleTable = columnsByTable.Count < 2
        If singleTable Then targetTable = columnsByTable.First.Key
      End If

      'Check if there is any column
      If targetColumns.Count = 0 Then Return False

      'Add classification to the designated tables
      Dim newColumns As ColumnViewCollection
      If singleTable Then
        ' AddWithResult returns the columns that were newly classified, and these become the undo
        ' set.
        newColumns = targetTable.ColumnClassifications.AddWithResult(Classification, targetColumns)
      Else
        newColumns = New ColumnViewCollection
        For Each kvp In columnsByTable
          ' Each table adds its own group, and the results are merged into one undo set across
          ' tables.
          newColumns.Merge(kvp.Key.ColumnClassifications.AddWithResult(Classification, kvp.Value))
        Next kvp
      End If

      'Check if any column was classified
      If newColumns.Count <= 0 Then Return False

      'Create undo command
      _undo = New RemoveColumnViewClassification(newColumns, Classification)

      'Exit
      Return True
    End Function

  End Class
End Namespace
