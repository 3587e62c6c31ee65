' Keeps ExpressionVariableDefinition objects in a dictionary keyed by their KeyOrName. Friend
' members TryAdd and ClearAll do all the changes. Public callers can only count, look up by name,
' test membership and enumerate.
Namespace Query
    ''' <summary>
    ''' THIS CLASS CAN ONLY BE CREATED INSIDE A MODEL OBJECT. USERS CANNOT CREATE INSTANCES 
    ''' OF THIS CUSTOM COLLECTION. The collection of <see cref="ExpressionVariableDefinition"/> 
    ''' objectsthat is exposed through the <see cref="DataModel.Model.ExpressionVariables"/>
    ''' collection.
    ''' </summary>
    Public Class ExpressionVariableDefinitionCollection
        Implements IEnumerable(Of ExpressionVariableDefinition)

#Region "Private Properties"
        Private ReadOnly _variables As Dictionary(Of String, ExpressionVariableDefinition)
#End Region

#Region "Constructor"
        Friend Sub New()
            ' Starts with capacity 1 and grows as definitions are added.
            Me._variables = New Dictionary(Of String, ExpressionVariableDefinition)(1)
        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property Count As Integer
            Get
                Return Me._variables.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As ExpressionVariableDefinition
            Get
                ' An unknown name throws KeyNotFoundException, so check Contains first.
                Return Me._variables(name)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal name As String) As Boolean
            Get
                Return Me._variables.ContainsKey(name)
            End Get
        End Property

#End Region

#Region "Private Function"
        ''' <summary>
        ''' The first definition added under a key stays. A later one with the same KeyOrName is
        ''' rejected with False and the stored one is not replaced.
        ''' </summary>
        Friend Function TryAdd(ByVal variable As ExpressionVariableDefinition) As Boolean
            If Me._variables.ContainsKey(variable.KeyOrName) Then
                Return False
            Else
                Me._variables.Add(variable.KeyOrName, variable)
                Return True
            End If
        End Function
        Friend Sub ClearAll()
            Me._variables.Clear()
        End Sub
#End Region

#Region "Public Methods"
        Public Function GetEnumerator() As IEnumerator(Of ExpressionVariableDefinition) Implements IEnumerable(Of ExpressionVariableDefinition).GetEnumerator
            ' Enumerates the dictionary's values. Calling TryAdd or ClearAll during the loop
            ' throws InvalidOperationException.
            Return Me._variables.Values.GetEnumerator()
        End Function
#End Region

#Region "Implements"
        ''' <summary>
        ''' The non-generic enumerator forwards to the typed one so both give the same sequence.
        ''' </summary>
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function
#End Region


    End Class
End Namespace
