Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
    Public NotInheritable Class SetCellValuesString
        Inherits SetCellValuesBase

        Private mValue As String

        Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row), setValue As String)
            MyBase.New(column, rows)
            mValue = setValue
        End Sub

        Public Sub New(table As Table, columnIdentity As IdentityBase, rows As IEnumerable(Of Row), setValue As String)
            MyBase.New(table, columnIdentity, rows)
            mValue = setValue
        End Sub

        ''' <summary>
        ''' Creates a SetCellValuesString command.
        ''' Use this constructor to setup a command that searches rows using searchOperator and setValue to rows, in which set value migth be an empty string.
        ''' </summary>
        ''' <param name="setColumn">Selects values to set from these column fo searched rows.</param>
        ''' <param name="rows">Search in these rows.</param>
        ''' <param name="findColumnIdentity">Search column identity. This column will be checked for selection if its values equal searchValue.</param>
        ''' <param name="findOperator">String comparision operator for string values.</param>
        ''' <param name="findCaseSensitive">Do case sensitive search (true) or case insensitive comparision (false).</param>
        ''' <param name="findValue">Search string value.</param>
        ''' <param name="setValue">Set value.</param>
        Public Sub New(setColumn As ColumnBase, rows As IEnumerable(Of Row), findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As String)
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            mValue = setValue
        End Sub

        Public ReadOnly Property SetValue As String
            Get
                ' Null and whitespace-only values are both treated as empty, so setting "  "
                ' clears the cell instead of storing blanks.
                If String.IsNullOrWhiteSpace(mValue) Then Return String.Empty
                Return mValue
            End Get
        End Property

        Friend Overrides Function Execute(rowMap As eS2Eyrg6jE5rJX7Z8y.gjVFKuaUOFJGBtVvpc) As Boolean
            Dim setColumn As ColumnBase = Me.Table.Columns(Me.SetColumnIdentity.Key)

            Me.IG564ikfh(rowMap, Me.Model)

            ' Changed rows are grouped by their old value so that one undo command per distinct
            ' old value can restore the whole group.
            Dim rowGroups As New Dictionary(Of String, RowCollection)

            For Each row As Row In Me.Rows
                ' Rows that belong to another table are skipped and are not part of the undo.
                If row.Table Is setColumn.Table Then
                    Dim changed As Boolean = False
                    Dim sourceCell As Cell = row.Cells(setColumn)

                    Dim sourceKey As String
                    If sourceCell.HasNonEmptyValue Then
                        ' The column's non-empty cells must hold a StringValue; any other value
                        ' type fails this cast.
                        sourceKey = CType(sourceCell.Value, StringValue).Value
                    Else
                        ' An empty old cell is keyed as an empty string, so its undo command
                        ' removes the value again.
                        sourceKey = String.Empty
                    End If

                    ' Empty to empty is no change, so no undo entry is made.
                    If String.IsNullOrEmpty(sourceKey) Then
                        If Not String.IsNullOrEmpty(Me.SetValue) Then
                            row.Cells.Add(setColumn.Key, Me.SetValue)
                            changed = True
                        End If
                    Else
                        If String.IsNullOrEmpty(Me.SetValue) Then
                            row.Cells.Remove(setColumn.Key)
                            changed = True
                        ElseIf sourceKey <> Me.SetValue Then
                            row.Cells.Add(setColumn.Key, Me.SetValue)
                            changed = True
                        End If
                    End If

                    If changed Then
                        If Not rowGroups.ContainsKey(sourceKey) Then rowGroups.Add(sourceKey, New RowCollection)

                        rowGroups(sourceKey).Add(row)
                    End If
                End If
            Next

            ' Nothing changed, so no undo group is created and False is returned.
            If rowGroups.Count = 0 Then Return False

            Me.CreateUndoGroup()

            ' For example, with A="x", B="y", C empty and "x" set, A is unchanged and B and C get
            ' one undo command each: "y" and empty.
            For Each rowGroup As KeyValuePair(Of String, RowCollection) In rowGroups
                Dim undoCommand As New SetCellValuesString(setColumn, rowGroup.Value, rowGroup.Key)
                Me.UndoGroup.Commands.Add(undoCommand)
            Next

            Return True
        End Function

    End Class
End Namespace
