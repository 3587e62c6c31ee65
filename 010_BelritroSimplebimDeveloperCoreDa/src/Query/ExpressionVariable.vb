Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
    ''' <summary>
    ''' A runtime immutable object, binding a <see cref="ExpressionVariableDefinition"/>
    ''' to the actual <see cref="DataModel.Table"/> and <see cref=" DataModel.ColumnBase"/> 
    ''' it references.
    ''' </summary>
    Public Class ExpressionVariable

#Region "Private Fields"
        ''' <summary>
        ''' Unique key for the var. Lookup key in the Expression Var Collection.
        ''' </summary>
        Private ReadOnly _keyOrName As String
        ''' <summary>
        ''' Var column linked to the table. But be able to exist independent of table..
        ''' </summary>
        Private ReadOnly _column As DataModel.ColumnBase
        ''' <summary>
        ''' Base unit. In case column is a measure value column, this is the intrinsic column unit..
        ''' </summary>
        Private ReadOnly _columnUnit As UnitDefinitionBase
        ''' <summary>
        ''' Result/output unit.
        ''' </summary>
        Private ReadOnly _resultUnit As UnitDefinitionBase
        ''' <summary>
        ''' Is the current result unit different from the column unit?.
        ''' </summary>
        Private ReadOnly _isUnitConverted As Boolean
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Friend Sub New(ByVal keyOrName As String, ByVal column As DataModel.ColumnBase)
            Me.New(keyOrName, column, Nothing)
        End Sub
        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Friend Sub New(ByVal keyOrName As String, ByVal column As DataModel.ColumnBase, ByVal resultUnit As UnitDefinitionBase)
            Me._keyOrName = keyOrName
            Me._column = column
            ' Only measure value columns carry a unit. Any other column, including a Nothing
            ' column, takes the Else branch and ends with no units and no conversion.
            If TypeOf column Is MeasureValueColumnBase Then
                Me._columnUnit = DirectCast(column, MeasureValueColumnBase).Unit
                If Not resultUnit Is Nothing Then
                    Me._resultUnit = resultUnit
                Else
                    ' With no explicit result unit, the model's unit for the same unit type is
                    ' used. This is how a variable's output follows the model's display units.
                    Me._resultUnit = Me._column.Model.Units.GetUnit(Me._columnUnit.UnitType)
                End If
                ' If the model has no unit for that type, the column's own unit is used. That
                ' makes the comparison below come out as not converted.
                If Me._resultUnit Is Nothing Then
                    Me._resultUnit = Me._columnUnit
                End If
                ' This must run after both fallbacks so that it compares the final result unit.
                If Me._columnUnit = Me._resultUnit Then
                    Me._isUnitConverted = False
                Else
                    Me._isUnitConverted = True
                End If
            Else
                'No unit at all
                Me._columnUnit = Nothing
                Me._resultUnit = Nothing
                Me._isUnitConverted = False
            End If
        End Sub
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Unique key for the var. Lookup key in the Expression Var Collection.
        ''' </summary>
        Public ReadOnly Property KeyOrName As String
            Get
                Return Me._keyOrName
            End Get
        End Property
        ''' <summary>
        ''' Table that contains this expression var's referred column.
        ''' </summary>
        Public ReadOnly Property Table As DataModel.Table
            Get
                Return Me._column.Table
            End Get
        End Property
        ''' <summary>
        ''' Var column linked to the table.
        ''' </summary>
        Public ReadOnly Property Column() As DataModel.ColumnBase
            Get
                Return Me._column
            End Get
        End Property
        ''' <summary>
        ''' Returns true if the column has unit. In practice only
        ''' <see cref="MeasureValueColumnBase"/> inherited classes
        ''' return <c>True</c>.
        ''' </summary>
        Public ReadOnly Property HasColumnUnit() As Boolean
            Get
                Return Not Me._columnUnit Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' Base unit. In case column is a measure value column, this is the intrinsic column unit.
        ''' </summary>
        Public ReadOnly Property ColumnUnit() As Units.UnitDefinitionBase
            Get
                Return Me._columnUnit
            End Get
        End Property
        ''' <summary>
        ''' Returns true if the expression variable outputs unit.
        ''' </summary>
        Public ReadOnly Property HasResultUnit() As Boolean
            Get
                Return Not Me._resultUnit Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' Result/output unit.
        ''' </summary>
        Public ReadOnly Property ResultUnit() As Units.UnitDefinitionBase
            Get
                Return Me._resultUnit
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Gets the var value(s) from the passed in row.
        ''' </summary>
        Public Function TryGetValue(ByVal row As DataModel.Row, ByRef value As DataModel.CellValueBase) As Boolean
            Dim cell As DataModel.Cell = Nothing
            ' A variable built with a Nothing column reports no value instead of failing. In that
            ' case value is left as passed in.
            If Nothing Is Me.Column Then
                Return False
            Else
                ' The row must not be Nothing. It is dereferenced without a check.
                cell = row.Cells(Me.Column)
                ' Any status other than Available returns False and leaves value unchanged, so
                ' callers must not read value after a False result.
                If cell.Status = DataModel.CellStatus.Available Then
                    value = cell.Value
                    Return True
                Else
                    Return False
                End If
            End If
        End Function
#End Region

    End Class
End Namespace
