' Carries the parameters for adding a column to a schema table: its identity, column type and
' aggregation, plus a unit type and symbol for measure values. The command only stores these
' values and exposes them as read-only properties. It reports itself as not undoable and offers no
' undo command. The measure-value constructor chains to the general one with
' ColumnType.MeasureValue, so its column type is fixed.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Public NotInheritable Class AddColumn
    Inherits ModelSchemaCommandBase

#Region "Fields"
    ''' <summary>
    ''' Not ReadOnly, unlike the other fields, because SetTable can swap the target table after
    ''' construction.
    ''' </summary>
    Private _table As Table
    Private ReadOnly _columnIdentity As IdentityBase
    Private ReadOnly _columnType As ColumnType
    Private ReadOnly _columnAggregationType As AggregationType
    Private ReadOnly _columnUnitType As Belritro.Simplebim.Developer.Core.Units.UnitType
    Private ReadOnly _columnUnitSymbol As String
#End Region

#Region "Constructors"

    ''' <summary>A column of the given type and aggregation.</summary>
    Public Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal columnType As ColumnType, ByVal aggregationType As AggregationType)
        Me._table = table
        Me._columnIdentity = columnIdentity
        Me._columnType = columnType
        Me._columnAggregationType = aggregationType
    End Sub

    ''' <summary>A measure value column of the given unit type, with the unit of the symbol when one is given.</summary>
    Public Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal unitType As Belritro.Simplebim.Developer.Core.Units.UnitType, ByVal aggregationType As AggregationType, ByVal unitSymbol As String)
        ' The general constructor leaves the unit type and symbol at their defaults, so they are
        ' set only on this path, for measure columns.
        Me.New(table, columnIdentity, ColumnType.MeasureValue, aggregationType)
        Me._columnUnitType = unitType
        Me._columnUnitSymbol = unitSymbol
    End Sub

#End Region

#Region "Methods"

#End Region

#Region "Properties"

    Public ReadOnly Property Table As Table
        Get
            Return Me._table
        End Get
    End Property
    ''' <summary>
    ''' Friend, so only code in the same assembly can retarget the command; the column settings stay
    ''' as they were constructed.
    ''' </summary>
    Friend Sub SetTable(value As Table)
        Me._table = value
    End Sub
    Public ReadOnly Property ColumnIdentity As IdentityBase
        Get
            Return Me._columnIdentity
        End Get
    End Property
    Public ReadOnly Property ColumnType As ColumnType
        Get
            Return Me._columnType
        End Get
    End Property
    Public ReadOnly Property ColumnAggregationType As AggregationType
        Get
            Return Me._columnAggregationType
        End Get
    End Property
    Public ReadOnly Property ColumnUnitType As Belritro.Simplebim.Developer.Core.Units.UnitType
        Get
            Return Me._columnUnitType
        End Get
    End Property
    Public ReadOnly Property ColumnUnitSymbol As String
        Get
            Return Me._columnUnitSymbol
        End Get
    End Property
    ''' <summary>
    ''' With no undo, this command cannot be reversed, and Undo returns Nothing to match.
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
