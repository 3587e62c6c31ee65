' Copies values from a source column into a target column for each row the base class selects,
' then records undo commands that restore the previous values. The source cell is either in the
' same row or in a row reached by following a reference column one or more hops, optionally aiming
' for a given table. Optional regular expressions extract part of a single string value before it
' is converted to the target column's type. Execute calls PrepareExecute, rewrites cells row by
' row, then calls CreateUndo and adds one SetCellValues command per group of previous values.
Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
Partial Public NotInheritable Class CopyCellValues
    Inherits CopyValuesBase

    ''' <summary>
    ''' Identity of the column values are read from; its key is looked up in Table when no reference
    ''' is set, otherwise in the table of the row the reference walk ends on, so that key must exist
    ''' there.
    ''' </summary>
    Public ReadOnly Property ColumnIdentityFrom As IdentityBase

    ''' <summary>
    ''' When set, the source row is found by following the column with this key from the target row,
    ''' repeating on each reached row while its table still has that column.
    ''' </summary>
    Private ReadOnly _refColumnIdentity As IdentityBase
    ''' <summary>
    ''' Table the reference walk aims for; Nothing accepts the first referenced row. It also picks
    ''' among several referenced rows.
    ''' </summary>
    Private ReadOnly _TableFrom As Table
    ''' <summary>
    ''' With _TableFrom set, True keeps walking past a matching row, so the last row of _TableFrom
    ''' along the chain wins instead of the first.
    ''' </summary>
    Private ReadOnly _UseLastTableFrom As Boolean

#Region " constructors & destructor"

    ''' <summary>
    ''' Stores only the target table, rows and column identity; no source identity, reference or
    ''' table filter is set.
    ''' </summary>
    Public Sub New(toTable As Table, toRows As IEnumerable(Of Row), toColumnIdentity As IdentityBase)
        MyBase.New(toTable, toRows, toColumnIdentity)
    End Sub

    ''' <summary>
    ''' Copies within each row of toTable from the source column to the target column; no reference
    ''' is followed.
    ''' </summary>
    Public Sub New(toTable As Table, fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase, copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpressions As List(Of String))
        MyBase.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
        ColumnIdentityFrom = fromColumnIdentity
    End Sub

    ''' <summary>
    ''' Source values come from the first row reached through refColumnIdentity.
    ''' </summary>
    Public Sub New(toTable As Table, fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase, refColumnIdentity As IdentityBase, copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpressions As List(Of String))
        MyBase.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
        ColumnIdentityFrom = fromColumnIdentity
        _refColumnIdentity = refColumnIdentity
    End Sub

    ''' <summary>
    ''' Like the previous constructor, but the walk continues until it reaches a row of tableFrom.
    ''' </summary>
    Public Sub New(toTable As Table, fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase, refColumnIdentity As IdentityBase,
                   tableFrom As Table, useLastTableFrom As Boolean,
                   copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpressions As List(Of String))
        MyBase.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
        ColumnIdentityFrom = fromColumnIdentity
        _refColumnIdentity = refColumnIdentity
        _TableFrom = tableFrom
        _UseLastTableFrom = useLastTableFrom
    End Sub

    ''' <summary>
    ''' Targets a column object and explicit rows instead of a table and a column identity.
    ''' </summary>
    Public Sub New(toColumn As ColumnBase, toRows As IEnumerable(Of Row), fromColumnIdentity As IdentityBase, refColumnIdentity As IdentityBase,
                   tableFrom As Table, useLastTableFrom As Boolean,
                   copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpressions As List(Of String))
        MyBase.New(toColumn, toRows, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
        ColumnIdentityFrom = fromColumnIdentity
        _refColumnIdentity = refColumnIdentity
        _TableFrom = tableFrom
        _UseLastTableFrom = useLastTableFrom
    End Sub

    ''' <summary>
    ''' Same-row copy over explicit rows, without regular expressions.
    ''' </summary>
    Public Sub New(toTable As Table, toRows As IEnumerable(Of Row), fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase,
                   copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean)
        MyBase.New(toTable, toRows, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues)
        ColumnIdentityFrom = fromColumnIdentity
    End Sub

    Public Sub New(toTable As Table, toRows As IEnumerable(Of Row), fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase,
                   copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpression As String)
        MyBase.New(toTable, toRows, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpression)
        ColumnIdentityFrom = fromColumnIdentity
    End Sub

    Public Sub New(toTable As Table, toRows As IEnumerable(Of Row), fromColumnIdentity As IdentityBase, toColumnIdentity As IdentityBase,
                   copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpressions As List(Of String))
        MyBase.New(toTable, toRows, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
        ColumnIdentityFrom = fromColumnIdentity
    End Sub

#End Region

#Region " public methods"

    ''' <summary>
    ''' Always returns True. Rows without a reachable source cell of matching aggregation type are
    ''' skipped; a found source that is empty or fails to convert clears the target only when
    ''' CopyEmptyValues is set and the target had a value.
    ''' </summary>
    Friend Function Execute(rowTracker As RowTracker) As Boolean

        Dim oConvertedValue As CellValueBase = Nothing
        Dim oRows As RowCollection = Nothing
        Dim oColumnWithRefTo As ColumnBase = Nothing
        ' Reused across rows; in the regex branch it is the column found for the current row,
        ' because oCellFrom2 is only set right after a successful lookup.
        Dim oColumnFrom As ColumnBase = Nothing
        ' Rows whose target was empty before the copy; undo passes Nothing for them.
        Dim oRowsToList As RowCollection = Nothing

        Dim oCommand As SetCellValues

        ' Called before anything reads ActualRows or ColumnTo.
        Call PrepareExecute(rowTracker)

        'logic start
        '-----------

        Dim oCellsByValue As New Dictionary(Of CellValueBase, RowCollection)

        ' oCellsByValue groups changed rows by their previous value, so undo can restore each
        ' group with one SetCellValues; keys are matched by CellValueBase equality.
        For Each oRowTo As Row In ActualRows

            'only if the cell is empty or the overwrite option for not-empty cells is set to true
            Dim oCellTo As Cell = oRowTo.Cells(ColumnTo.Key)
            ' A cell holding an empty value counts as empty, so with OverwriteNonEmptyValues False
            ' only such cells are filled.
            Dim oToValue As CellValueBase = If(oCellTo.HasNonEmptyValue, oCellTo.Value, Nothing)
            If (OverwriteNonEmptyValues OrElse oToValue Is Nothing) Then

                Dim oCellFrom2 As Cell = Nothing
                If _refColumnIdentity Is Nothing Then
                    ' Same-row case: a source column missing from Table, or whose aggregation type
                    ' differs from the target's, leaves oCellFrom2 Nothing and the row untouched.
                    If Table.Columns.TryGetItem(ColumnIdentityFrom.Key, oColumnFrom) AndAlso ColumnTo.AggregationType = oColumnFrom.AggregationType Then
                        oCellFrom2 = oRowTo.Cells(oColumnFrom.Key)
                    End If
                Else
                    Dim oRowFrom As Row = oRowTo
                    Dim oRowFrom2 As Row = Nothing

                    Dim bFound As Boolean
                    ' Each pass moves oRowFrom one hop; the walk ends when the current row's table
                    ' lacks the reference column, a lookup fails or returns no rows, or bFound is
                    ' set.
                    While oRowFrom.Table.Columns.TryGetItem(_refColumnIdentity.Key, oColumnWithRefTo)

                        If TypeOf oColumnWithRefTo Is ReferenceColumn Then
                            ' A ReferenceColumn yields one row, written straight into oRowFrom.
                            If Not oRowFrom.Helper.TryGetReferencedRow(_refColumnIdentity, oRowFrom) Then Exit While
                        Else
                            ' Other columns may yield several rows; an empty result ends the walk
                            ' like a failed lookup.
                            If Not oRowFrom.Helper.TryGetReferencedRows(_refColumnIdentity, oRows) OrElse oRows.Count = 0 Then Exit While

                            ' Among several referenced rows, one in _TableFrom is preferred,
                            ' otherwise the first is taken.
                            If _TableFrom Is Nothing Then
                                oRowFrom = oRows.First
                            Else
                                oRowFrom = Nothing
                                For Each oRow As Row In oRows
                                    If oRow.Table Is _TableFrom Then
                                        oRowFrom = oRow
                                        Exit For
                                    End If
                                Next

                                If oRowFrom Is Nothing Then oRowFrom = oRows.First
                            End If
                        End If

                        'determine if oRowFrom is valid
                        If _TableFrom Is Nothing Then
                            ' Without a target table the first hop is accepted.
                            oRowFrom2 = oRowFrom
                            bFound = True
                        ElseIf oRowFrom.Table Is _TableFrom Then
                            oRowFrom2 = oRowFrom
                            ' Example: target→X→Y→Z with X and Y in _TableFrom; oRowFrom2 becomes
                            ' X, then Y, and the walk goes on, so Y is used once a later table
                            ' lacks the reference column.
                            If _UseLastTableFrom Then
                                bFound = False
                            Else
                                bFound = True
                            End If
                        Else
                            ' Rows of other tables only serve as hops; if the walk never reaches
                            ' _TableFrom, oRowFrom2 stays Nothing and nothing is copied.
                            bFound = False
                        End If

                        If bFound Then Exit While
                    End While

                    'copy value
                    oCellFrom2 = Nothing
                    ' The source column is looked up in the reached row's own table, not in Table.
                    If oRowFrom2 IsNot Nothing AndAlso oRowFrom2.Table.Columns.TryGetItem(ColumnIdentityFrom.Key, oColumnFrom) AndAlso oColumnFrom.AggregationType = ColumnTo.AggregationType Then
                        oCellFrom2 = oRowFrom2.Cells(oColumnFrom.Key)
                    End If
                End If

                If oCellFrom2 IsNot Nothing Then
                    ' An empty source takes the same path as a failed conversion.
                    If Not oCellFrom2.HasNonEmptyValue Then
                        oConvertedValue = Nothing
                    ElseIf HasRegularExpressions AndAlso oColumnFrom.ColumnType = ColumnType.String AndAlso oColumnFrom.AggregationType = AggregationType.Single Then
                        Dim value As String = CType(oCellFrom2.Value, StringValue).Value

                        Dim replaceValue As CellValueBase = Nothing
                        Dim replaceString As String
                        ' Patterns are tried in order; the first for which Engine.GetMatchValue
                        ' returns a string wins, and if none does the source is treated as empty.
                        For Each pattern As String In RegularExpressions

                            replaceString = Engine.GetMatchValue(Regex.Match(value, pattern))
                            If replaceString Is Nothing Then
                                Continue For
                            End If

                            replaceValue = New StringValue(replaceString)
                            Exit For
                        Next

                        If replaceValue Is Nothing Then
                            oConvertedValue = Nothing
                        Else
                            ' A string target takes the extracted text as is; otherwise a
                            ' temporary Cell on the target row in the source column is converted,
                            ' so the usual conversion rules apply.
                            If ColumnTo.ColumnType = ColumnType.String Then
                                oConvertedValue = replaceValue
                            ElseIf Not ModelHelper.TryConvertSingleCellValue(New Cell(replaceValue, oRowTo, oColumnFrom), ColumnTo, oConvertedValue) Then
                                oConvertedValue = Nothing
                            End If
                        End If
                    ElseIf Not ModelHelper.TryConvertSingleCellValue(oCellFrom2, ColumnTo, oConvertedValue) Then
                        oConvertedValue = Nothing
                    End If

                    'copy or remove
                    If oConvertedValue Is Nothing Then
                        ' An already empty target with no source value is left alone and gets no
                        ' undo entry.
                        If Not oToValue Is Nothing AndAlso CopyEmptyValues Then

                            'remove value
                            oRowTo.Cells.Remove(ColumnTo.Key)

                            'add to dictionary cell without value to set them empty
                            If Not oCellsByValue.ContainsKey(oToValue) Then oCellsByValue.Add(oToValue, New RowCollection)
                            ' Cleared rows are grouped under their old value so undo can put it
                            ' back.
                            oCellsByValue(oToValue).Add(oRowTo)
                        End If
                    Else
                        'apply value
                        oRowTo.Cells.Add(ColumnTo.Key, oConvertedValue)

                        'add to dictionary cell with new value
                        If oToValue Is Nothing Then
                            ' Previously empty rows are kept apart because Nothing cannot be a
                            ' Dictionary key.
                            If oRowsToList Is Nothing Then
                                oRowsToList = New RowCollection
                            End If
                            oRowsToList.Add(oRowTo)
                        Else
                            ' Overwritten rows are grouped under the value they held before.
                            If Not oCellsByValue.ContainsKey(oToValue) Then oCellsByValue.Add(oToValue, New RowCollection)
                            oCellsByValue(oToValue).Add(oRowTo)
                        End If
                    End If
                End If
            End If
        Next

        'create undo-command
        Call Me.CreateUndo()

        ' One SetCellValues per distinct previous value, restoring it on ColumnTo for that group's
        ' rows.
        For Each kvp In oCellsByValue
            oCommand = New SetCellValues(ColumnTo, kvp.Value, kvp.Key)
            Call Me.AddUndoCommand(oCommand)
        Next
        ' Passes Nothing as the value for rows whose target was empty before the copy.
        If oRowsToList IsNot Nothing Then
            oCommand = New SetCellValues(ColumnTo, oRowsToList, Nothing)
            Call Me.AddUndoCommand(oCommand)
        End If

        '------------
        'logic end

        Return True

    End Function

#End Region

End Class
End Namespace
