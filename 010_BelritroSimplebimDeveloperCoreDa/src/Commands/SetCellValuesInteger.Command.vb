' Sets one integer column to a single value, or clears it when the value is Nothing, across a set
' of rows, and records how to reverse the change. Execute writes or removes each row's cell and
' groups every changed row by its previous value. It then builds an undo group holding one inverse
' command per distinct previous value, plus one for rows that had no value. It returns False and
' creates no undo group when no cell actually changed.
Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
Public NotInheritable Class SetCellValuesInteger
    Inherits SetCellValuesBase

#Region "Constructors"
    Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row), value As Integer?)
        MyBase.New(column, rows)
        mSetValue = value
    End Sub

    Public Sub New(table As Table, columnIdentity As IdentityBase, rows As IEnumerable(Of Row), value As Integer?)
        MyBase.New(table, columnIdentity, rows)
        mSetValue = value
    End Sub

    Public Sub New(column As ColumnBase, row As Row, value As Integer?)
        MyBase.New(column, row)
        mSetValue = value
    End Sub

    Public Sub New(table As Table, columnIdentity As IdentityBase, row As Row, value As Integer?)
        MyBase.New(table, columnIdentity, row)
        mSetValue = value
    End Sub

    Public Sub New(table As Table, setColumnIdentity As IdentityBase, findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As Integer?)
        MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
        mSetValue = setValue
    End Sub

    Public Sub New(setColumn As ColumnBase, rows As IEnumerable(Of Row), findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As Integer?)
        MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
        mSetValue = setValue
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Nothing means the cells are removed rather than set.
    ''' </summary>
    Public ReadOnly Property SetValue As Integer?
        Get
            Return mSetValue
        End Get
    End Property
#End Region

#Region "Methods"
    Friend Overrides Function Execute(rowTracker As RowTracker) As Boolean
        Dim emptyRows As RowCollection = Nothing
        ' The column is looked up by its identity key, so the key must exist in this command's
        ' table.
        Dim column As ColumnBase = Table.Columns.Item(Me.SetColumnIdentity.Key)
        UpdateItemReferences(rowTracker, Model)
        ' Keyed by previous value so each distinct old value needs only one undo command, e.g.
        ' setting 9 where rows A and B held 5, C held 7 and D was empty gives {5: A,B} {7: C} plus
        ' D in emptyRows, so three undo commands.
        Dim iByRow As New Dictionary(Of Integer, RowCollection)
        Dim changed As Boolean
        Dim cell As Cell
        Dim oldValue As Integer?
        For Each iRow As Row In Rows
            ' Rows that belong to another table are ignored and never recorded.
            If iRow.Table Is column.Table Then
                changed = False
                cell = iRow.Cells(column)
                If cell.HasNonEmptyValue Then
                    ' The stored value is cast directly to an integer cell value, so a non-empty
                    ' cell in this column must hold one.
                    oldValue = DirectCast(cell.Value, CellValues.IntegerValue).Value
                Else
                    oldValue = Nothing
                End If

                If oldValue.HasValue Then
                    If SetValue.HasValue Then
                        ' Rows already holding the target value are left untouched and stay out of
                        ' the undo group.
                        If Not oldValue = SetValue Then
                            iRow.Cells.Add(column.Key, SetValue.Value)
                            changed = True
                        End If
                    Else
                        ' A Nothing target removes the cell instead of storing an empty value.
                        iRow.Cells.Remove(column.Key)
                        changed = True
                    End If
                Else
                    If SetValue.HasValue Then
                        iRow.Cells.Add(column.Key, SetValue.Value)
                        changed = True
                    End If
                End If

                If changed Then
                    If oldValue.HasValue Then
                        If Not iByRow.ContainsKey(oldValue.Value) Then
                            iByRow.Add(oldValue.Value, New RowCollection)
                        End If
                        iByRow(oldValue.Value).Add(iRow)
                    Else
                        ' Created only when needed, so Nothing here means no previously empty row
                        ' was changed.
                        If emptyRows Is Nothing Then
                            emptyRows = New RowCollection
                        End If
                        emptyRows.Add(iRow)
                    End If
                End If
            End If
        Next

        ' Nothing changed, so no undo group is created and the caller sees False.
        If iByRow.Count = 0 AndAlso emptyRows Is Nothing Then
            Return False
        End If

        CreateUndoGroup()
        Dim groupCommand As SetCellValuesInteger = Nothing
        For Each kvp In iByRow
            groupCommand = New SetCellValuesInteger(column, kvp.Value, kvp.Key)
            Me.UndoGroup.Commands.Add(groupCommand)
        Next

        If emptyRows IsNot Nothing Then
            ' Undo for rows that were empty passes Nothing, which removes the cells again.
            groupCommand = New SetCellValuesInteger(column, emptyRows, Nothing)
            Me.UndoGroup.Commands.Add(groupCommand)
        End If
        Return True
    End Function
#End Region

#Region "Members"
    Private mSetValue As Integer?
#End Region
End Class
End Namespace
