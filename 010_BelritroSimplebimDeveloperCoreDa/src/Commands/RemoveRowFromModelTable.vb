' Removes a row from its model table while first recording everything needed to restore it.
' Execute resolves the live row through the row tracker and then fills a command group, in this
' order: re-adding the row by table and key, rejoining its manual row groups, restoring the cells
' that reference it, restoring its own cells, and re-attaching any 3D geometry actors. The row is
' disposed only after this state has been read. Undo returns that group.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Public Class RemoveRowFromModelTable
    Inherits ModelDataCommandBase
    Private _row As Row
    Private _Model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model
    Public Overrides ReadOnly Property Model() As DataModel.Model
        Get
            Return _Model
        End Get
    End Property
    ''' <summary>
    ''' De te verwijderen rij
    ''' </summary>
    Public ReadOnly Property Row() As Row
        Get
            Return _row
        End Get
    End Property
    Public Sub New(ByVal row As Row)
        _row = row
        ' The model is captured at construction so that Execute can still pass it to the tracker
        ' after _row is replaced.
        _Model = row.Model
    End Sub
    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property
    Friend Function Execute(ByVal rowTracker As RowTracker) As Boolean
        Dim refs As List(Of Cell) = Nothing
        Dim rowview As RowView = Nothing
        ' Swaps the stored row for the instance the tracker currently holds for it, so the later
        ' steps read that row.
        _row = rowTracker.GetCurrentRow(Row, Model)

        ' A new group is created on each call, so Undo reflects only the latest execution.
        _undo = New ModelCommandGroup(Me)
        _undo.Commands.Add(New AddRowToModelTable(Row.Table, Row.KeyValue))

        'terugzetten van rij in de geselecteerde rijgroepen
        For Each rowgrp In Model.Groups

            ' Only manual groups are recorded; membership in other group types is not restored.
            If (TypeOf (rowgrp) Is ManualRowGroup) Then
                If (rowgrp.Rows.Contains(Row)) Then

                    _undo.Commands.Add(New AddRowsToRowGroup(CType(rowgrp, ManualRowGroup), Row))
                End If
            End If
        Next

        ' The cells that reference the row are restored by the undo.
        refs = New List(Of Cell)(Row.ReferencedByCells)

        If (refs IsNot Nothing) Then
            For Each celref In refs

                _undo.Commands.Add(New SetCellValues(celref))
            Next
        End If

        'Alle cellen terugzetten in undo commando
        Dim rowCell As Cell
        For Each cel As ColumnBase In Row.Table.Columns
            ' ReferencedBy columns are skipped here; that side of the links is restored through
            ' the referencing cells collected above.
            If (cel.ColumnType <> ColumnType.ReferencedBy) Then

                rowCell = Row.Cells(cel)
                _undo.Commands.Add(New SetCellValues(rowCell))
            End If
        Next

        If (Row.HasReferenceGeometry3D) Then
            _undo.Commands.Add(New AddActorsToModelRow(Row, Row.ReferenceGeometry3D.ActorKeys))
        End If

        For Each view In Model.ModelViews

            If (view.TryGetInScopeRow(Row, rowview)) Then
                For Each clr In rowview.Table.RowClassifications.GetRowClassifications(rowview)
                Next
            End If
        Next
        ' Disposal must come last, because every undo entry above is built from the row's current
        ' state.
        Row.Dispose()

        Return True
    End Function
    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            ' Holds Nothing until Execute has run.
            Return _undo
        End Get
    End Property

    Private _undo As ModelCommandGroup

End Class
End Namespace
