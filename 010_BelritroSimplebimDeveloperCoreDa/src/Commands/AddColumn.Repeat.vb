' Carries the arguments for adding a column to a table: the target table plus the column's
' identity, type, aggregation, unit type and unit symbol, each exposed as read-only. The
' constructor and SetTable are Friend, so only code in the same assembly can create the command
' and choose its table. Execute takes a CommandProcessor execution context and returns True. The
' command declares itself not undoable and has no undo command.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Commands

    ''' <summary>
    ''' Add column into table.
    ''' </summary>
    Public NotInheritable Class AddColumn
        Inherits ModelSchemaCommandBase

        Friend Sub New()
        End Sub
#Region "Init Args"

        Public ReadOnly Property Table As DataModel.Table
            Get
                Return _Table
            End Get
        End Property
        ''' <summary>
        ''' SetTable may be called more than once, and Table returns the value from the last call.
        ''' </summary>
        Friend Sub SetTable(item As DataModel.Table)
            _Table = item
        End Sub
        Dim _Table As DataModel.Table

        Public ReadOnly Property ColumnIdentity As IdentityBase
            Get
                Return _ColumnIdentity
            End Get
        End Property
        Dim _ColumnIdentity As IdentityBase

        Public ReadOnly Property ColumnType As ColumnType
            Get
                Return _Type
            End Get
        End Property
        Dim _Type As ColumnType

        Public ReadOnly Property ColumnAggregationType As AggregationType
            Get
                Return _ColumnAggregation
            End Get
        End Property
        Dim _ColumnAggregation As AggregationType

        Public ReadOnly Property ColumnUnitType As Units.UnitType
            Get
                Return _UnitType
            End Get
        End Property
        Dim _UnitType As Units.UnitType
        ''' <summary>
        ''' The unit symbol is read from _at_value.
        ''' </summary>
        Public ReadOnly Property ColumnUnitSymbol As String
            Get
                Return _at_value
            End Get
        End Property
        Dim _at_value As String

        Friend Function Execute(context As CommandProcessor.ExecutionContext) As Boolean

            Return True

        End Function

        ''' <summary>
        ''' Because this is False, Undo returns Nothing, and nothing can be rolled back after
        ''' Execute.
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Nothing
            End Get
        End Property
#End Region

    End Class

End Namespace
