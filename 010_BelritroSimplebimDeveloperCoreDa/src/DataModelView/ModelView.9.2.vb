Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Namespace DataModelView
Partial Public MustInherit Class ModelView

#Region "Private fields"


#End Region

#Region "Public properties"


#End Region

#Region "Construction"


#End Region

#Region "Protected methods"
    ''' <summary>
    ''' Create full filter on a table
    ''' </summary>
    ''' <param name="modelTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetNewTable(modelTable As Table) As TableView
        Return New TableView(Me, modelTable)
    End Function


    Protected Overridable Sub AfterCreateTables(inScopeTables As ModelViewInscopeTableCollection)

    End Sub

    Protected Overridable Function TableFilter(item As TableView) As Boolean
        Return True
    End Function


#End Region

#Region "Interface implementation"
#End Region

#Region "Public methods"

#Region "Query "

    ''' <summary>
    ''' Will we have rows iwth the given sample expander?
    ''' </summary>
    ''' <param name="expander"></param>
    ''' <returns></returns>
    ''' <remarks>Do not forget to check special expander "SampleTablesAllRows"</remarks>
    Public Function QueryIsValid(expander As SampleExpander) As Boolean

        If Not expander Is Nothing Then

            If expander.Count <> 0 Then
                EnsureValid()
                ' Each key needs at least one of its model columns to report a filtered-in column;
                ' one key without any makes the whole expander invalid.
                For Each key As IdentityBase In CType(expander, IEnumerable(Of IdentityBase))
                    Dim columns = CType(Model.Columns(key), ColumnCollection)

                    Dim column As ColumnView
                    Dim hasUniqueId As Boolean = False
                    For Each item As ColumnBase In columns

                        If item.TryGetFilteredInColumn(column) Then
                            hasUniqueId = True
                            Exit For
                        End If
                    Next
                    If Not hasUniqueId Then
                        Return False
                    End If
                Next
            End If
        End If
        ' A Nothing or empty expander counts as valid.
        Return True

    End Function

    ''' <summary>
    ''' Is the given sample row resolvale after pick of agiven expander?
    ''' </summary>
    ''' <param name="sample"></param>
    ''' <param name="expander"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryIsValid(sample As RowView, expander As SampleExpander) As Boolean

        If sample Is Nothing Then
            Return False
        End If
        ' Rows from tables that are not members of this view are rejected before any key is
        ' checked.
        If Not IsMember(sample.Table) Then
            Return False
        End If
        If Not expander Is Nothing Then

            If expander.Count <> 0 Then
                EnsureValid()
                For Each key As IdentityBase In CType(expander, IEnumerable(Of IdentityBase))
                    ' This overload only requires each key to exist as a column of the sample's
                    ' table.
                    Dim column = CType(sample.Table.InScopeColumns(key), ColumnView)
                    If column Is Nothing Then
                        Return False
                    End If

                Next
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Solve sample expander from a given sample
    ''' </summary>
    ''' <param name="sample"></param>
    ''' <param name="expander"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunQuery(sample As RowView, expander As SampleExpander) As RowViewCollection
        EnsureValid()
        Dim sourceModel As DataModel.Model = Model
        ' None and SampleTablesAllRows return here without building a query or reading the keys;
        ' any value other than the four listed throws.
        Select Case expander.SampleExpansionType
            Case SampleExpansionType.None
                Return New RowViewCollection(sample)
            Case SampleExpansionType.SampleTablesAllRows
                Return New RowViewCollection(CType(sample.Table.Rows, IEnumerable(Of RowView)))
            Case SampleExpansionType.AnyTablesFilteredRows
                ' ok prcoessed in the caled Sub
            Case SampleExpansionType.SampleTablesFilteredRows
                ' ok prcoessed in the caled Sub 
            Case Else
                Throw New ArgumentException(NameOf(expander), expander.SampleExpansionType.ToString)
        End Select

        Dim query As New ModelRowQuery(sourceModel)
        Dim table As TableView = CType(sample.Table, TableView)
        ' Only this expansion type limits the query to the sample's table; AnyTablesFilteredRows
        ' adds no table item.
        If expander.SampleExpansionType = SampleExpansionType.SampleTablesFilteredRows Then
            Dim tableItem As New TableInstanceQueryItem(table.ModelTable)
            query.Add(tableItem)
        End If

        ' An empty expander leaves this True, so the result is an empty collection rather than
        ' every row of the model.
        Dim notReadyForRunQuery As Boolean = (expander.Count = 0)
        For Each key As IdentityBase In CType(expander, IEnumerable(Of IdentityBase))
            Dim column As ColumnView
            Dim value As Cell
            Dim v As String = String.Empty

            notReadyForRunQuery = False
            ' Every key must name a string column of the sample's table; the first key that is
            ' missing or not a string ends the loop and the whole result is empty, never a partial
            ' query.
            If table.InScopeColumns.TryGetColumn(key, column) AndAlso column.ColumnType = DataModel.Columns.ColumnType.String Then
                value = sample.Cells(column)
                v = CType(value.StringValue, String)
                ' Each key adds one equality item on the sample's own value to the same query;
                ' with keys A and B the query holds two items.
                Dim strq As New StringValueQueryItem(key, StringOperator.Equal, True, v)
                query.Add(strq)
            Else
                notReadyForRunQuery = True
                Exit For
            End If

        Next

        If notReadyForRunQuery = True Then
            Return New RowViewCollection
        End If
        Return RunQuery(query)
    End Function

    ''' <summary>
    ''' Returns query result
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunQuery(query As ModelRowQuery) As RowViewCollection
        EnsureValid()
        Dim rowQuery As DataCube.Query.RowCollection = query.AllRows
        Dim row As DataModel.Row
        Dim result As New RowViewCollection
        Dim item As RowView
        Dim table As TableView
        For Each row In rowQuery
            ' Model rows whose table has no view here, or whose row has no view in that table, are
            ' left out, so the result can be shorter than query.AllRows.
            table = Me.TableViewByTableRef(row.Table.LocalRef)
            If table IsNot Nothing Then
                item = table.InScopeRows(row)
                If item IsNot Nothing Then
                    result.Add(item)
                End If
            End If
        Next
        Return result
    End Function

#End Region


    Protected Overridable Function GetPickCandidateRows(key As ActorKey) As RowViewCollection
        Dim resolvedSample As ReferenceValueList
        resolvedSample = Model.GetSamplesBySampleExpander.GetOrEmpty(key)
        Return GetRowViewList(resolvedSample)

    End Function


    Public Function GetPickedRow(actorId As String, solver As PickSolver) As RowView
        EnsureValid()
        Dim candidate As RowViewCollection = GetPickCandidateRows(actorId)
        Return GetPickResult(candidate, solver)

    End Function
    Public Function GetPickedRow(actorId As Integer, solver As PickSolver) As RowView
        EnsureValid()
        Dim candidate As RowViewCollection = GetPickCandidateRows(actorId)
        Return GetPickResult(candidate, solver)

    End Function
#End Region

End Class


End Namespace
