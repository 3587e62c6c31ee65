' Removes one classification from column views, either from a single column, from every in-scope
' column of a table, or from an arbitrary collection of columns, and keeps an undo command for the
' change. The constructor that is called picks the mode: it sets Column, or sets Table with
' AllColumns, or sets Columns. ModelView and Execute test these modes in the same order: single
' column, then all columns, then the collection. Execute passes the columns to the owning table's
' ColumnClassifications, once per table, and merges the columns returned into an
' AddColumnViewClassification. Undo returns that command, and it is Nothing until Execute has run.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

    Public Class RemoveColumnViewClassification

        Inherits ModelViewCommandBase

        ''' <summary>
        ''' In collection mode the model view comes from the first column's table. An empty
        ''' collection yields Nothing, which Execute treats as a failure.
        ''' </summary>
        Public Overrides ReadOnly Property ModelView() As ModelView
            Get
                ' SingleColumn is tested first, so a set Column decides the mode even if other
                ' properties are also set.
                If SingleColumn Then
                    Return Column.Table.ModelView
                Else
                    If AllColumns Then
                        Return Table.ModelView
                    Else
                        If Columns.Count <> 0 Then
                            Return Columns.First().Table.ModelView
                        Else
                            'Empty!!
                            Return Nothing
                        End If
                    End If
                End If
            End Get
        End Property

#Region " Constructor "
        ''' <summary>
        ''' Table mode. The columns are read from Table.InScopeColumns when Execute runs, not when
        ''' the command is built.
        ''' </summary>
        Public Sub New(ByVal table As DataModelView.TableView, ByVal classification As ClassificationBase)
            MyBase.New()
            Me.Table = table
            Me.AllColumns = True
            Me.Classification = classification
        End Sub

        ''' <summary>
        ''' Collection mode. Column stays Nothing and AllColumns stays False, so both earlier checks
        ''' fall through to Columns.
        ''' </summary>
        Public Sub New(ByVal columns As DataModelView.ColumnViewCollection, ByVal classification As ClassificationBase)
            MyBase.New()
            Me.Columns = columns
            Me.Classification = classification
        End Sub

        Public Sub New(ByVal column As DataModelView.ColumnView, ByVal classification As ClassificationBase)
            MyBase.New()
            Me.Column = column
            Me.Classification = classification
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the table that contains all columns to be removed
        ''' </summary>
        Public ReadOnly Property Table() As DataModelView.TableView


        ''' <summary>
        ''' Gets a value that specifies if all
        ''' columns should be removed from the table
        ''' </summary>
        Public ReadOnly Property AllColumns() As Boolean


        ''' <summary>
        ''' Gets a value that specifies if only
        ''' one column should be removed from the table
        ''' </summary>
        Public ReadOnly Property SingleColumn() As Boolean
            Get
                ' Only the single-column constructor sets Column, so this flag marks that mode.
                Return Column IsNot Nothing
            End Get
        End Property


        ''' <summary>
        ''' The collection of columns the classification is removed from
        ''' </summary>
        Public ReadOnly Property Columns() As DataModelView.ColumnViewCollection

        ''' <summary>
        ''' Gets the column the classification is removed from
        ''' </summary>
        Public ReadOnly Property Column() As DataModelView.ColumnView

        ''' <summary>
        ''' Gets the classification to be removed from
        ''' the columns of the table
        ''' </summary>
        Public ReadOnly Property Classification() As ClassificationBase
#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns True only when the removal calls return at least one column. Those columns
        ''' become the undo target.
        ''' </summary>
        Friend Function Execute() As Boolean
            Dim mergedInputColumns As DataModelView.ColumnViewCollection
            Dim inputColumns As DataModelView.ColumnViewCollection
            Dim columnCollection As DataModelView.ColumnViewCollection = Nothing
            Dim columnDic As Dictionary(Of DataModelView.TableView, DataModelView.ColumnViewCollection) = Nothing
            Dim targetTable As DataModelView.TableView = Nothing
            Dim tableEvaluated As Boolean
            Dim [single] As DataModelView.ColumnView
            Dim kvp As KeyValuePair(Of DataModelView.TableView, DataModelView.ColumnViewCollection)

            ' A Nothing model view only arises from an empty collection. The undo field is cleared
            ' here so that Undo returns Nothing.
            If Me.ModelView Is Nothing Then
                Me.undoRemoveColumnClassification = Nothing
                Return False
            End If

            If SingleColumn Then
                inputColumns = New DataModelView.ColumnViewCollection(Column)
                tableEvaluated = True
                targetTable = Column.Table
            Else

                If AllColumns Then
                    inputColumns = New DataModelView.ColumnViewCollection(Table.InScopeColumns)
                    tableEvaluated = True
                    targetTable = Table
                Else
                    inputColumns = Columns

                    'Group the selected columns by their table
                    columnDic = New Dictionary(Of DataModelView.TableView, DataModelView.ColumnViewCollection)()
                    ' Grouping example: columns A1 and A2 from table A plus B1 from table B give
                    ' {A: [A1, A2], B: [B1]}. Each table then removes the classification from its
                    ' own group.
                    For Each [single] In inputColumns
                        If columnDic.TryGetValue([single].Table, columnCollection) = False Then
                            columnCollection = New DataModelView.ColumnViewCollection
                            columnDic.Add([single].Table, columnCollection)
                        End If
                        columnCollection.Add([single])
                    Next

                    ' The empty collection was already rejected by the ModelView check, so the
                    ' count here is at least 1. That makes First safe when only one table is
                    ' involved.
                    tableEvaluated = columnDic.Count < 2
                    If tableEvaluated Then
                        kvp = columnDic.First()
                        targetTable = kvp.Key
                    End If
                End If

            End If

            ' This can still happen in table mode when the table has no in-scope columns.
            If inputColumns.Count = 0 Then
                Return False
            End If

            If tableEvaluated Then
                ' A single table handles the whole set in one call.
                mergedInputColumns = targetTable.ColumnClassifications.RemoveWithResult(Classification, inputColumns)
            Else
                mergedInputColumns = New DataModelView.ColumnViewCollection

                For Each kvp In columnDic
                    ' The per-table results are merged so that one undo command covers every table
                    ' touched.
                    mergedInputColumns.Merge(kvp.Key.ColumnClassifications.RemoveWithResult(Classification, kvp.Value))
                Next
            End If

            'If undo is possible ...
            If mergedInputColumns.Count > 0 Then
                ' The undo re-adds the classification only to the returned columns, not to every
                ' input column.
                Me.undoRemoveColumnClassification = New AddColumnViewClassification(mergedInputColumns, Classification)
                Return True
            Else
                Return False
            End If

        End Function

#End Region

#Region " Undo "

        ''' <summary>
        ''' Gets a value that specifies if
        ''' the command can be rolled back
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                ' This is fixed at True, but Undo can still be Nothing after a failed or
                ' unexecuted run.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the UndoCommand object 
        ''' </summary>
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return Me.undoRemoveColumnClassification
            End Get
        End Property

        'UndoCommand
        Private undoRemoveColumnClassification As AddColumnViewClassification

#End Region

    End Class

End Namespace
