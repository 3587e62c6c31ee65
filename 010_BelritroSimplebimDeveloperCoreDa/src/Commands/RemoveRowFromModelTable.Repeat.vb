' Removes a row from its model table through the controller and, while doing so, builds the undo
' group that will restore it. Redo captures the state it needs before disposing the row: re-adding
' the row, its manual group memberships, the cells that reference it, its own cell values and its
' reference geometry actors. The Undo property exposes that group once Redo has run.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Commands
Public Class RemoveRowFromModelTable
    Inherits ModelDataCommandBase

    Private _row As DataModel.Row


    Private _model As DataModel.Model

    Private _undo As ModelCommandGroup

    Public Overrides ReadOnly Property Model As DataModel.Model
        Get
            Return _model
        End Get
    End Property

    Public ReadOnly Property Row As DataModel.Row
        Get
            Return _row
        End Get
    End Property

    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Function Redo(ByVal DataModelController As EventThrottledDataModelController) As Boolean
        Dim cells As List(Of DataModel.Cell) = Nothing
        Dim rowView As RowView = Nothing

        ' The row returned by the controller replaces _row, so every later step reads that
        ' returned row.
        Me._row = DataModelController.RemoveRowFromModelTable(Row, Model)
        ' A fresh undo group is built on each Redo, discarding any group from an earlier run.
        Me._undo = New ModelCommandGroup(Me)
        ' Re-adding the row comes first in the group, ahead of the membership, cell and actor
        ' commands added below.
        Me._undo.Commands.Add(New AddRowToModelTable(Row.Table, Row.KeyValue))

        For Each rowGroup As DataModel.RowGroupBase In Model.Groups
            ' Only manual groups get a membership-restore command.
            If TypeOf rowGroup Is DataModel.ManualRowGroup Then
                If rowGroup.Rows.Contains(Row) Then
                    Me._undo.Commands.Add(New AddRowsToRowGroup(DirectCast(rowGroup, DataModel.ManualRowGroup), Row))
                End If
            End If
        Next

        ' Tables without ReferencedBy are asked for referencing cells; otherwise only
        ' self-references are collected, and if neither applies cells stays Nothing.
        If Not Row.Table.AllowReferencedBy Then
            cells = Row.Table.GetReferencingCells(Row.Reference)
        ElseIf Row.HasSelfReference() Then
            cells = Row.GetSelfReference().ReferencedByCells(Model)
        End If

        If Not cells Is Nothing Then

            For Each cell As DataModel.Cell In cells

                Me._undo.Commands.Add(New SetCellValues(cell))

            Next

        End If

        For Each column As DataModel.ColumnBase In Row.Table.Columns

            ' ReferencedBy columns get no SetCellValues entry.
            If column.ColumnType <> DataModel.Columns.ColumnType.ReferencedBy Then

                Dim cell As DataModel.Cell

                cell = Row.Cells(column)

                Me._undo.Commands.Add(New SetCellValues(cell))

            End If

        Next

        If Row.HasReferenceGeometry Then
            Me._undo.Commands.Add(New AddActorsToModelRow(Row, Row.ReferenceGeometry.GetActorKeys()))

        End If

        For Each tableView As ModelView In Model.ModelViews
            If tableView.TryGetInScopeRow(Row.Reference, rowView) Then
                For Each classification As ClassificationBase In rowView.Table.RowClassifications.GetRowClassifications(rowView)
                Next
            End If
        Next

        ' Disposal comes last because the captures above read the row's cells and geometry.
        Row.Dispose()
        Return True

    End Function


    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return Me._undo
        End Get
    End Property
End Class
End Namespace
