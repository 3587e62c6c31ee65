' Converts a table column to another column type or measure unit and records how to reverse that
' conversion. Run first builds an undo group, while the column still has its old type and data.
' The group holds a conversion back to the current type or unit, followed by commands that restore
' each stored cell value. Run then prepares the conversion and applies it through the table's
' column collection. Undo returns that group, so it is only set once Run has executed.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Units

Namespace Commands
    Partial Public Class ConvertColumn : Inherits ModelSchemaCommandBase

        Private _undoGroup As ModelCommandGroup

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        Friend Sub SetTable(value As Table)
            _table = value
        End Sub

        Public ReadOnly Property Column As ColumnBase
            Get
                Dim col As ColumnBase = Nothing
                ' The column is looked up by its identity key on every access rather than held
                ' directly, and the result is Nothing when the table no longer has that key.
                If Me.Table.Columns.TryGetColumn(_columnIdentity.Key, col) Then Return col
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ConvertTo As ColumnType
            Get
                Return _convertTo
            End Get
        End Property

        Friend ReadOnly Property ConvertToUnit As UnitDefinitionBase
            Get
                Return _convertToUnit
            End Get
        End Property

        Public ReadOnly Property ConvertFromUnit As UnitDefinitionBase
            Get
                Return _convertFromUnit
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                ' This is Nothing until Run has created the group.
                Return _undoGroup
            End Get
        End Property

        Friend Function Run() As Boolean
            Me._undoGroup = New ModelCommandGroup(Me)

            Dim cmd As ConvertColumn
            ' A measure-value column is reversed by converting back to its current unit, while any
            ' other column is reversed by converting back to its current type.
            If Me.Column.ColumnType = ColumnType.MeasureValue Then
                cmd = New ConvertColumn(Me.Table, Me.Column.SourceIdentity, DirectCast(Me.Column, MeasureValueColumnBase).Unit)
            Else
                cmd = New ConvertColumn(Me.Table, Me.Column.SourceIdentity, Me.Column.ColumnType)
            End If
            Me._undoGroup.Commands.Add(cmd)

            ' Values are captured before the conversion changes them. Each entry pairs one cell
            ' value with the rows that hold it, so one SetCellValues command restores all of those
            ' rows.
            Dim data As New ColumnData(Me.Column)
            For Each rows As KeyValuePair(Of CellData, RowCollection) In data.Data
                Dim setCmd As New SetCellValues(Me.Table, Me.Column.SourceIdentity, rows.Value, rows.Key)
                Me._undoGroup.Commands.Add(setCmd)
            Next

            Dim res As PrepareConvertColumnResult
            ' The prepare overload depends on the target: a measure with an explicit source unit,
            ' a measure with only a target unit, or a plain column type.
            If Me.ConvertTo = ColumnType.MeasureValue Then
                If Me.ConvertFromUnit IsNot Nothing Then
                    res = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertToUnit, Me.ConvertFromUnit)
                Else
                    res = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertToUnit)
                End If
            Else
                res = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertTo)
            End If

            Me.Table.Columns.ConvertColumn(res)

            Return True
        End Function

    End Class
End Namespace
