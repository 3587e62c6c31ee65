' Holds what is needed to find one variable's column in any table: a key, an alias, a set of
' column identities, an optional result unit and a key-usage flag. TryGetVariable walks the
' identities against a given table and, on the first column the table resolves, builds an
' ExpressionVariable under the same key, passing the unit along only when one was set. All state
' is fixed at construction, so one definition can be bound to many tables.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
    ''' <summary>
    ''' This immutable unconnected object holds all information required to bind this variable
    ''' to a Column from an individual <see cref="DataModel.Table"/>. It is stored in the
    ''' <see cref="Expression.ExpressionDefinition"/> object to connect all expressions to the
    ''' <see cref="DataModel.Model"/>.
    ''' </summary>
    Public Class ExpressionVariableDefinition

#Region "Private Fields"
        ''' <summary>
        ''' Used both as the key of the built ExpressionVariable and as the dictionary key in
        ''' ExpressionVariableDefinitionCollection.
        ''' </summary>
        Private ReadOnly _keyOrName As String
        Private ReadOnly _useKey As Boolean
        ''' <summary>
        ''' The HashSet drops duplicate identities. Its enumeration order is not guaranteed to
        ''' follow insertion order, so if a table holds columns for several identities, which one
        ''' wins is not set by the order given.
        ''' </summary>
        Private ReadOnly _identities As HashSet(Of IdentityBase)
        Private ReadOnly _resultUnit As UnitDefinitionBase
        Private ReadOnly _variableAlias As String
#End Region

#Region "Constructor"
        Friend Sub New(ByVal keyOrName As String, ByVal variableAlias As String, ByVal identity As IdentityBase, ByVal usesKey As Boolean)
            Me._keyOrName = keyOrName
            Me._identities = New HashSet(Of IdentityBase)
            Me._identities.Add(identity)
            Me._variableAlias = variableAlias
            Me._useKey = usesKey
            Me._resultUnit = Nothing
        End Sub
        ''' <summary>
        ''' The overloads that take several identities always set _useKey to False. Only the
        ''' single-identity overloads accept usesKey.
        ''' </summary>
        Friend Sub New(ByVal keyOrName As String, ByVal variableAlias As String, ByVal identities As IEnumerable(Of IdentityBase))
            Me._keyOrName = keyOrName
            Me._variableAlias = variableAlias
            Me._identities = New HashSet(Of IdentityBase)(identities)
            Me._resultUnit = Nothing
            Me._useKey = False
        End Sub
        Friend Sub New(ByVal keyOrName As String, ByVal variableAlias As String, ByVal identity As IdentityBase, ByVal unit As UnitDefinitionBase, ByVal usesKey As Boolean)
            Me._keyOrName = keyOrName
            Me._variableAlias = variableAlias
            Me._identities = New HashSet(Of IdentityBase)
            Me._identities.Add(identity)
            Me._resultUnit = unit
            Me._useKey = usesKey
        End Sub
        Friend Sub New(ByVal keyOrName As String, ByVal variableAlias As String, ByVal identities As IEnumerable(Of IdentityBase), ByVal unit As UnitDefinitionBase)
            Me._keyOrName = keyOrName
            Me._variableAlias = variableAlias
            Me._identities = New HashSet(Of IdentityBase)(identities)
            Me._resultUnit = unit
            Me._useKey = False
        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property KeyOrName As String
            Get
                Return Me._keyOrName
            End Get
        End Property

        ''' <summary>
        ''' Alias Reference Name
        ''' </summary>
        Public ReadOnly Property VariableAlias As String
            Get
                Return Me._variableAlias
            End Get
        End Property
        Public ReadOnly Property UsesIdentityKey As Boolean
            Get
                Return Me._useKey
            End Get
        End Property
        ''' <summary>
        ''' Builds a new list on every call, so callers cannot change the internal set.
        ''' TryGetVariable enumerates this copy.
        ''' </summary>
        Public ReadOnly Property Identities As ObjectModel.ReadOnlyCollection(Of IdentityBase)
            Get
                Return Me._identities.ToList().AsReadOnly()
            End Get
        End Property
        Public ReadOnly Property HasUnit As Boolean
            Get
                Return Not Me._resultUnit Is Nothing
            End Get
        End Property
        Public ReadOnly Property Unit As UnitDefinitionBase
            Get
                Return Me._resultUnit
            End Get
        End Property

#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Returns True with var set for the first identity the table resolves to a column.
        ''' Otherwise it returns False and leaves var as passed in.
        ''' </summary>
        Public Function TryGetVariable(ByVal table As DataModel.Table, ByRef var As ExpressionVariable) As Boolean
            Dim column As DataModel.ColumnBase = Nothing
            For Each id As IdentityBase In Me.Identities
                If table.TryGetColumn(id, column) Then
                    ' With a unit, the ExpressionVariable converts to it. Without one,
                    ' ExpressionVariable falls back to the model's unit for the column's unit
                    ' type, or to the column's own unit.
                    If Not Me.Unit Is Nothing Then
                        var = New ExpressionVariable(Me.KeyOrName, column, Me.Unit)
                    Else
                        var = New ExpressionVariable(Me.KeyOrName, column)
                    End If
                    Return True
                End If
            Next
            Return False
        End Function
#End Region

    End Class
End Namespace
