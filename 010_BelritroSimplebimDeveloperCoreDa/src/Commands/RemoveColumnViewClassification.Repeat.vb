' Removes one classification from column views chosen in one of three modes: a single column,
' every in-scope column of a table, or a free collection that may span several tables. Execute
' builds the target set and groups it by table. It asks each table's column-classification store
' to remove the classification, and merges the columns that store returns. Those columns feed an
' AddColumnViewClassification, which Undo hands back.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
  ''' <summary>
  ''' Remove the classification from the <see cref="ColumnView"/> object in a <see cref="TableView"/>
  ''' </summary>
  ''' <remarks></remarks>
  Public Class RemoveColumnViewClassification
    Inherits ModelViewCommandBase

    Private _table As TableView
    Private _allColumns As Boolean
    Private _columns As ColumnViewCollection
    Private _column As ColumnView
    Private _classification As ClassificationBase
    Private _undoCommand As AddColumnViewClassification

    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
      Get
        ' The mode checks run in the same order as in Execute: single column first, then all
        ' columns, then the collection.
        If Me.SingleColumn Then Return Column.Table.ModelView

        If _allColumns Then Return Table.ModelView

        ' An empty collection yields Nothing, so Execute returns False before it changes anything.
        If Columns.Count = 0 Then Return Nothing

        Return Columns.First.Table.ModelView
      End Get
    End Property

    Public ReadOnly Property Table As TableView
      Get
        Return _table
      End Get
    End Property

    ''' <summary>
    ''' Remove classification from all columnView's in the <see cref="TableView"/>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AllColumns As Boolean
      Get
        Return _allColumns
      End Get
    End Property

    Public ReadOnly Property SingleColumn As Boolean
      Get
        Return (_column IsNot Nothing)
      End Get
    End Property

    Public ReadOnly Property Columns As ColumnViewCollection
      Get
        Return _columns
      End Get
    End Property

    Public ReadOnly Property Column As ColumnView
      Get
        Return _column
      End Get
    End Property

    Public ReadOnly Property Classification As ClassificationBase
      Get
        Return _classification
      End Get
    End Property

    ''' <summary>
    ''' Remove the classification from the <see cref="ColumnView"/>'s
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function Execute() As Boolean

      Dim sameTable As ColumnViewCollection = Nothing
      Dim columnsbyTables As Dictionary(Of TableView, ColumnViewCollection) = Nothing
      Dim modifiedTable As TableView = Nothing

      If Me.ModelView Is Nothing Then
        ' Clears the undo from any earlier run, so Undo does not return a stale command.
        _undoCommand = Nothing
        Return False
      End If

      Dim targetColumns As ColumnViewCollection
      Dim singleTable As Boolean
      If Me.SingleColumn Then
        targetColumns = New ColumnViewCollection(Me.Column)
        singleTable = True
        modifiedTable = Me.Column.Table
      ElseIf Me.AllColumns Then
        'remove the classification from all columns
        targetColumns = New ColumnViewCollection(Me.Table.InScopeColumns)
        singleTable = True
        modifiedTable = Me.Table
      Else
        targetColumns = Me.Columns

        'group the columns by their table
        columnsbyTables = New Dictionary(Of TableView, ColumnViewCollection)
        ' Grouping example: columns A1 and A2 of table A with B1 of table B give two entries, so
        ' singleTable becomes False.
        For Each item In targetColumns
          If Not columnsbyTables.TryGetValue(item.Table, sameTable) Then
            sameTable = New ColumnViewCollection
            columnsbyTables.Add(item.Table, sameTable)
          End If
          sameTable.Add(item)
        Next

        ' Columns cannot be empty here, because ModelView would have returned Nothing. So the
        ' dictionary holds at least one entry and First always finds it.
        singleTable = columnsbyTables.Count < 2
        If singleTable Then
          Dim ts = columnsbyTables.First

          modifiedTable = ts.Key
        End If
      End If

      ' This matters mainly in the all-columns mode, where a table may have no in-scope columns.
      If targetColumns.Count = 0 Then
        Return False
      End If

      Dim freeColumns As ColumnViewCollection
      If singleTable Then
        ' The returned collection is the set the undo command re-adds, so only columns the store
        ' reports are restored.
        freeColumns = modifiedTable.ColumnClassifications.RemoveWithResult(Me.Classification, targetColumns)
      Else
        freeColumns = New ColumnViewCollection
        For Each ts In columnsbyTables
          ' Each table's store removes the classification only from its own group, and the results
          ' are merged into one set for the undo.
          freeColumns.Merge(ts.Key.ColumnClassifications.RemoveWithResult(Me.Classification, ts.Value))
        Next
      End If

      ' An empty result means no target column held the classification, so Execute returns False
      ' and creates no new undo.
      If freeColumns.Count > 0 Then
        _undoCommand = New AddColumnViewClassification(freeColumns, Me.Classification)

        Return True
      End If
      Return False

    End Function

    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        Return _undoCommand
      End Get
    End Property

  End Class
End Namespace
