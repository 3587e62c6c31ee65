' Expands one sample row into a collection of matching rows and provides overridable defaults for
' building and filtering table views. RunQuery picks a strategy from the expander's expansion
' type. The unfiltered types answer directly from the sample or its table. The filtered types
' build a ModelRowQuery with one string-equality condition per column identity, taken from the
' sample's own cell values.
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
        ' The default builds a TableView over the given model table for this view; subclasses can
        ' override it to supply a different TableView.
        Return New TableView(Me, modelTable)
    End Function


    ''' <summary>
    ''' Does nothing by default; overrides receive the collection of in-scope tables.
    ''' </summary>
    Protected Overridable Sub AfterCreateTables(inScopeTables As ModelViewInscopeTableCollection)

    End Sub

    Protected Overridable Function TableFilter(item As TableView) As Boolean
        ' The default accepts every table view; an override returns False to exclude one.
        Return True
    End Function


#End Region

#Region "Interface implementation"
#End Region

#Region "Public methods"

#Region "Query "



    ''' <summary>
    ''' Solve sample expander from a given sample
    ''' </summary>
    ''' <param name="sample"></param>
    ''' <param name="expander"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunQuery(sample As RowView, expander As SampleExpander) As RowViewCollection
        CheckDisposed()
        Dim sourceModel As DataModel.Model = Model
        ' The two unfiltered types return immediately, while the two filtered types fall through
        ' to build a query below.
        Select Case expander.ExpansionType
            Case SampleExpansionType.None
                Return New RowViewCollection(sample)
            Case SampleExpansionType.SampleTablesAllRows
                Return New RowViewCollection(sample.Table.InScopeRows)
            Case SampleExpansionType.AnyTablesFilteredRows
                ' ok prcoessed in the caled Sub
            Case SampleExpansionType.SampleTablesFilteredRows
                ' ok prcoessed in the caled Sub 
            Case Else
                Throw New ArgumentException(NameOf(expander), expander.ExpansionType.ToString)
        End Select

        Dim query As New ModelRowQuery(sourceModel)
        Dim table As TableView = sample.Table
        ' Only this type limits the query to the sample's own model table; AnyTablesFilteredRows
        ' leaves the table open, so matches can come from any table.
        If expander.ExpansionType = SampleExpansionType.SampleTablesFilteredRows Then
            Dim tableItem As New TableInstanceQueryItem(table.ModelTable)
            query.AddQueryItem(tableItem)
        End If

        ' This starts True only when the expander has no column identities, so such an expander
        ' yields an empty result.
        Dim notReadyForRunQuery As Boolean = Not expander.HasColumnIdentities
        For Each key As IdentityBase In expander.ColumnIdentities
            Dim column As ColumnView = Nothing
            Dim value As Cell
            Dim v As String = String.Empty

            notReadyForRunQuery = False
            ' Each identity must resolve to a String column among the sample table's in-scope
            ' columns. For example, with identities Name (string) and Area (not string), Name adds
            ' an equality condition, Area stops the loop, and the result is empty.
            If table.InScopeColumns.TryGetColumn(key, column) AndAlso column.ColumnType = DataModel.Columns.ColumnType.String Then
                value = sample.Cells(column.Key)
                v = CType(value.Value, StringValue).Value
                Dim strq As New StringValueQueryItem(key, StringOperator.Equal, True, {v})
                query.AddQueryItem(strq)
            Else
                notReadyForRunQuery = True
                Exit For
            End If

        Next

        If notReadyForRunQuery = True Then
            Return New RowViewCollection
        End If
        ' Passes the combined conditions to the RunQuery overload that takes a query.
        Return RunQuery(query)
    End Function


#End Region




#End Region

End Class


End Namespace
