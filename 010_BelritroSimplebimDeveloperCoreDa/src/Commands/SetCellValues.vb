' Sets one column's cell data on a group of rows, or removes that cell where the data is missing
' or unavailable, and records how to undo the change. The constructors only choose the target rows
' and the data to write, and Execute does the work. Execute resolves the column through the table
' and rewrites reference values for the tracker's model. It then snapshots the column over the
' rows and writes each row. Finally it fills an undo group with one SetCellValues per snapshot
' entry, each built with the table-based constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
    Partial Public Class SetCellValues
        Inherits SetCellValuesBase

        ''' <summary>
        ''' Data written to each target row. When it is Nothing or has an Unavailable status,
        ''' Execute removes the cell instead of adding it.
        ''' </summary>
        Protected Friend mSetData As CellData

        ''' <summary>
        ''' Passes the column, rows and find criteria to the base unchanged. Only the value to write
        ''' is wrapped here.
        ''' </summary>
        Public Sub New(ByVal setcolumn As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal findColumnIdentity As IdentityBase, ByVal findOperator As StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, ByVal setValue As CellValueBase)
            MyBase.New(setcolumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            mSetData = New CellData(setValue)
        End Sub
        Public Sub New(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal setValue As CellValueBase)
            MyBase.New(column, rows)
            mSetData = New CellData(setValue)
        End Sub

        Public Sub New(ByVal column As ColumnBase, ByVal row As Row, ByVal setValue As CellValueBase)
            MyBase.New(column, row)
            mSetData = New CellData(setValue)
        End Sub

        ''' <summary>
        ''' Restores a column's cell data (value or status) on the rows that held it.
        ''' </summary>
        Public Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal rows As IEnumerable(Of Row), ByVal setData As CellData)
            MyBase.New(table, columnIdentity, rows)
            mSetData = setData
        End Sub

        ''' <summary>
        ''' Sets the cell's row back to what the cell holds now (an empty cell clears it).
        ''' </summary>
        Public Sub New(ByVal cell As Cell)
            MyBase.New(cell.Column, cell.Row)
            mSetData = New CellData(cell)
        End Sub

        Public ReadOnly Property SetValue As CellValueBase
            Get
                Return mSetData.Value
            End Get
        End Property

        ''' <summary>
        ''' In this code the function always returns True. The undo group is created only after the
        ''' rows have changed.
        ''' </summary>
        Friend Overrides Function Execute(ByVal rowTracker As RowTracker) As Boolean
            Dim sourceColumn As ColumnBase = Table.Columns(SetColumnIdentity.Key)
            Dim destColumnKey As ColumnKey = sourceColumn.Key

            UpdateItemReferences(rowTracker, Model)

            If mSetData IsNot Nothing AndAlso mSetData.Status = CellStatus.Available Then
                If TypeOf mSetData.Value Is CellValues.ReferenceValue Then
                    ' Rewrites the reference for the target model through the tracker before it is
                    ' written. mSetData is replaced, so later runs use the rewritten value.
                    mSetData = New CellData(rowTracker.CopyReferenceValueFrom(DirectCast(mSetData.Value, CellValues.ReferenceValue)), mSetData.TypeName)
                ElseIf TypeOf mSetData.Value Is CellValues.ReferenceValueList Then
                    mSetData = New CellData(rowTracker.CopyReferenceValueFrom(DirectCast(mSetData.Value, CellValues.ReferenceValueList)), mSetData.TypeName)
                End If
            End If

            ' Built before any row is changed. Its entries become the undo commands below.
            Dim column As ColumnData = New ColumnData(sourceColumn, Rows)

            For Each row As Row In Rows
                ' With nothing to write, the cell key is removed rather than set.
                If mSetData Is Nothing OrElse mSetData.Status = CellStatus.Unavailable Then
                    row.Cells.Remove(destColumnKey)
                Else
                    row.Cells.Add(destColumnKey, mSetData)
                End If
            Next

            CreateUndoGroup()

            ' Adds one undo command per key. For example, if three rows held two distinct values,
            ' two commands are added, each restoring its own rows.
            For Each ri As KeyValuePair(Of CellData, RowCollection) In column.Data
                Dim com As New SetCellValues(Table, sourceColumn.SourceIdentity, ri.Value, ri.Key)
                UndoGroup.Commands.Add(com)
            Next

            Return True
        End Function

    End Class
End Namespace
