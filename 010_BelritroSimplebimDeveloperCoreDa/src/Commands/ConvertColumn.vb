' Converts one table column to another column type, or a measure column to another unit, and
' records how to reverse it. Execute first builds an undo group: a ConvertColumn back to the
' column's current type or unit, then one SetCellValues per group of rows sharing a cell value. It
' then has the table's column collection prepare the conversion and applies the prepared result.
' Column is looked up again by identity key on every access, so the undo snapshot has to be taken
' before the conversion changes the column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Commands
    Partial Public Class ConvertColumn
        Inherits ModelSchemaCommandBase

        Private _Table As Table
        Private _ColumnIdentity As IdentityBase
        Private _ConvertTo As ColumnType
        Private _ConvertToUnit As UnitDefinitionBase
        Private _ConvertFromUnit As UnitDefinitionBase
        ''' <summary>
        ''' Stays Nothing until Execute runs, so Undo returns Nothing before then.
        ''' </summary>
        Private _UndoCommand As ModelCommandGroup

        Public Sub New(table As Table, columnIdentity As IdentityBase, convertTo As ColumnType)
            _Table = table
            _ColumnIdentity = columnIdentity
            _ConvertTo = convertTo
        End Sub

        ''' <summary>
        ''' Converts a measure column to another unit.
        ''' </summary>
        Public Sub New(table As Table, columnIdentity As IdentityBase, convertToUnit As UnitDefinitionBase)
            ' Chaining fixes the target type to MeasureValue, so Execute takes one of the
            ' unit-based prepare branches.
            Me.New(table, columnIdentity, ColumnType.MeasureValue)
            _ConvertToUnit = convertToUnit
        End Sub

        Public Property Table As Table
            Get
                Return _Table
            End Get
            Friend Set(value As Table)
                _Table = value
            End Set
        End Property

        Public ReadOnly Property Column As ColumnBase
            Get
                Dim mCol As ColumnBase
                mCol = Nothing
                ' Returns Nothing when the key is absent. Execute uses Column without checking, so
                ' the column must exist in Table.Columns when Execute runs.
                If Me.Table.Columns.TryGetItem(Me._ColumnIdentity.Key, mCol) Then
                    Return mCol
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ConvertTo As ColumnType
            Get
                Return _ConvertTo
            End Get
        End Property

        Friend ReadOnly Property ConvertToUnit As UnitDefinitionBase
            Get
                Return _ConvertToUnit
            End Get
        End Property

        ''' <summary>
        ''' When this is not Nothing, Execute passes both the target and source units to the prepare
        ''' step.
        ''' </summary>
        Public ReadOnly Property ConvertFromUnit As UnitDefinitionBase
            Get
                Return _ConvertFromUnit
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _UndoCommand
            End Get
        End Property

        Friend Function Execute() As Boolean
            Dim mPrepareResult As PrepareConvertColumnResult

            'Convert column
            _UndoCommand = New ModelCommandGroup(Me)

            Dim mSetCellColData As SetCellValues
            Dim mColConvertCmd As ConvertColumn

            'Prepare a convert command for column itself
            If Me.Column.ColumnType <> ColumnType.MeasureValue Then
                mColConvertCmd = New ConvertColumn(Me.Table, Me.Column.SourceIdentity, Me.Column.ColumnType)
            Else
                mColConvertCmd = New ConvertColumn(Me.Table, Me.Column.SourceIdentity, CType(Me.Column, MeasureValueColumnBase).Unit)
            End If
            _UndoCommand.Commands.Add(mColConvertCmd)

            ' Data pairs each cell value with the rows holding it. For example, value A in rows 1
            ' and 3 and value B in row 2 give two SetCellValues commands.
            Dim mColData As New ColumnData(Me.Column)

            'Copy also cell values to be able to undo them (no need for calc factor of cell Values)
            For Each cellgrp As KeyValuePair(Of CellData, RowCollection) In mColData.Data
                mSetCellColData = New SetCellValues(Me.Table, Me.Column.SourceIdentity, cellgrp.Value, cellgrp.Key)
                _UndoCommand.Commands.Add(mSetCellColData)
            Next

            ' The target type picks the prepare overload: a type change, a unit change with an
            ' explicit source unit, or a unit change alone.
            If Me.ConvertTo <> ColumnType.MeasureValue Then
                mPrepareResult = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertTo)
            ElseIf Me.ConvertFromUnit IsNot Nothing Then
                mPrepareResult = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertToUnit, Me.ConvertFromUnit)
            Else
                mPrepareResult = Me.Table.Columns.PrepareConvertColumn(Me.Column, Me.ConvertToUnit)
            End If

            'Convert column itself
            Me.Table.Columns.ConvertColumn(mPrepareResult)

            Return True
        End Function

    End Class
End Namespace
