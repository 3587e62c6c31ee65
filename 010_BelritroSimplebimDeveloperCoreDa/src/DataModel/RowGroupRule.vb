' Pairs a row query with an AND-logic flag and derives two sets of integer keys from the query:
' table keys in _addedItems and column keys in _changedItems. TargetModelChangedHandler rebuilds
' both sets whenever Query is assigned, and the two Triggers functions then use them as membership
' tests for row-added and cell-changed events; TableIndex hands out a copy of the table keys.
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.Collections.ObjectModel

Namespace DataModel
Public Class RowGroupRule

    Private _query As ModelRowQuery
    Private _useAndLogic As Boolean

    Public Sub New(query As ModelRowQuery, useAndLogic As Boolean)
        Me.Query = query
        Me.UseAndLogic = useAndLogic
        TargetModelChangedHandler(query.TargetModel)
    End Sub


    Public Property Query As ModelRowQuery
        Set(value As ModelRowQuery)
            Me._query = value
            TargetModelChangedHandler(Query.TargetModel)
        End Set
        Get
            Return Me._query
        End Get
    End Property

    Public Property UseAndLogic As Boolean
        Set(value As Boolean)
            Me._useAndLogic = value
        End Set
        Get
            Return Me._useAndLogic
        End Get
    End Property

    Private _changedItems As HashSet(Of Integer)

    Friend Function TriggersChangesReevaluation(e As CellValueChangeEventArgs) As Boolean
        Return _changedItems.Contains(e.ColumnKey.Value)
    End Function

    Friend Function TriggersRowReevaluation(e As RowAddedEventArgs) As Boolean
        Return _addedItems.Contains(e.Row.TableKeyValue)
    End Function

    ''' <summary>
    ''' Example: with allowed tables 3 and 7 and a value item whose identity is found in column 12
    ''' of table 3, the table keys are {3, 7} and the column keys {12}; with no allowed tables and
    ''' the identity used in column 12 of table 3 and column 20 of table 5, they are {3, 5} and {12,
    ''' 20}.
    ''' </summary>
    Private Sub TargetModelChangedHandler(targetModel As Model)
        Dim col As ColumnBase = Nothing
        ' New sets on every call, so keys from a previous query never remain.
        _addedItems = New HashSet(Of Integer)
        _changedItems = New HashSet(Of Integer)

        If _query IsNot Nothing Then
            Dim tableQuery As TableReadOnlyCollection = _query.AllowedTables

            For Each tab As Table In tableQuery
                _addedItems.Add(tab.KeyValue)
            Next

            For Each q In _query.QueryItems
                Dim v As ValueQueryItem = TryCast(q, ValueQueryItem)
                If v IsNot Nothing Then
                    For Each identity As IdentityBase In v.ColumnIdentities
                        ' With no allowed tables, columns come from the whole target model and
                        ' each column's table is recorded as well; Continue For then skips the
                        ' per-table lookup below.
                        If tableQuery.Count = 0 Then
                            For Each col In targetModel.Identities.GetUsedInColumns(identity)
                                If Not _changedItems.Contains(col.KeyValue) Then
                                    _changedItems.Add(col.KeyValue)
                                    If Not _addedItems.Contains(col.Table.KeyValue) Then
                                        _addedItems.Add(col.Table.KeyValue)
                                    End If
                                End If
                            Next
                            Continue For
                        End If

                        For Each tab As Table In tableQuery
                            ' Tables that have no column for this identity contribute nothing.
                            If tab.TryGetColumn(identity, col) Then
                                _changedItems.Add(col.KeyValue)
                            End If
                        Next
                    Next
                End If
            Next
        End If
    End Sub

    Private _addedItems As HashSet(Of Integer)

    ''' <summary>
    ''' Gets a readonly list of the table indexes.
    ''' </summary>
    ''' <value>
    ''' Readonly table collection.
    ''' </value>
    Friend ReadOnly Property TableIndex As ReadOnlyCollection(Of Integer)
        Get
            ' Copying into a new list gives callers a snapshot that later rebuilds of _addedItems
            ' do not change.
            Dim r As New List(Of Integer)(_addedItems)
            Return r.AsReadOnly
        End Get
    End Property

End Class
End Namespace
