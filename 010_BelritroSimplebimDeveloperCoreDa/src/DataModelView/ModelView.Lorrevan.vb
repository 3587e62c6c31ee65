Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IWithAppearance3D,
                   IWithAppearance2D,
                   System.IDisposable,
                   IComparable(Of ModelView)

        Private UaBQirSmqm As ModelViewInscopeTableCollection
        Private hXsQEqQedb As ModelViewFilteredInTableCollection
        Private pILQevhiXH As Dictionary(Of Integer, Integer)
        Private YoNQcvDVcg As Dictionary(Of Integer, Integer)
        Private UdHQ3UsWJ4 As Boolean
        Private jFqQbub1t0 As ModelViewChangeEventArgs

        Friend Sub OnEventRowViewGroupFilteredInCleared()
            Dim args As RowViewGroupFilteredInClearedEventArgs

            ' While events are suspended, this event is dropped unless UdHQ3UsWJ4 is set. In that
            ' case it is stored in jFqQbub1t0 instead of being raised.
            If IsSuspendedEvents AndAlso Not UdHQ3UsWJ4 Then Return

            args = New RowViewGroupFilteredInClearedEventArgs

            If Not IsSuspendedEvents Then
                RaiseEvent RowViewGroupFilteredInCleared(Me, args)
            Else
                jFqQbub1t0.Add(args)
            End If

        End Sub

        ''' <summary>
        ''' Filtered in tables in Model view..
        ''' </summary>
        Public ReadOnly Property FilteredInTables As ModelViewFilteredInTableCollection
            Get
                Me.CheckDisposed()
                Return Me.hXsQEqQedb
            End Get
        End Property

        Public ReadOnly Property InScopeTables As ModelViewInscopeTableCollection
            Get
                Me.CheckDisposed()
                Return Me.UaBQirSmqm
            End Get
        End Property


        Private ReadOnly Property TablesByKey As Dictionary(Of TableKey, TableView)
            Get
                ' A new dictionary is built on every access. Add throws if two filtered-in tables
                ' share a key.
                Dim result As New Dictionary(Of TableKey, TableView)

                Dim item As TableView

                For Each item In Me.FilteredInTables
                    result.Add(item.Key, item)
                Next

                Return result
            End Get
        End Property

        Friend Sub AddTableForModelTable(ByVal modelTable As Table)
            Dim inScopeTable As TableView = Me.InScopeTables(modelTable.Key)

            ' A model table whose key is not in scope is ignored.
            If inScopeTable IsNot Nothing Then
                inScopeTable.AddModelTable(modelTable)
            End If
        End Sub

        Public ReadOnly Property TableClassifications As TableViewClassificationCollection
            Get
                Me.CheckDisposed()
                Return Me.Cy9QPp46CN
            End Get
        End Property

        ''' <summary>
        ''' An event that allows additional rows to be added manually to a particular <see cref="TableView"/>.
        ''' </summary>
        ''' <param name="classification">The classification indicating the rows should be added (should match with the <see cref="TableView.ClassificationColumn"/>.</param>
        ''' <param name="rows">The Collection of rows to add. Manipulate the collection to add only the rows preferred. Not thread-safe (create a new collection instead).</param>
        Protected Friend Overridable Sub AddRowViewClassificationRequested(ByVal classification As ClassificationBase,
                                                                           ByRef rows As IEnumerable(Of RowView))
        End Sub

        ''' <summary>
        ''' An event that allows to remove rows from a specific <see cref="TableView"/>.
        ''' </summary>
        ''' <param name="classification">The classification by which the cached links to rows should be removed.
        ''' Should match with the <see cref="TableView.ClassificationColumn"/> (as the classification behind).</param>
        ''' <param name="rows">The collection of rows to remove. Not thread-safe (create a new collection instead).</param>
        Protected Friend Overridable Sub RemoveRowViewClassificationRequested(ByVal classification As ClassificationBase,
                                                                              ByRef rows As IEnumerable(Of RowView))
        End Sub

        Friend Sub IncrementClassificationColumnCount(ByVal classificationId As Integer)
            ' This keeps a count per classification id of the columns carrying it. For example,
            ' two increments give 2, and two decrements then remove the entry.
            If Me.YoNQcvDVcg.ContainsKey(classificationId) Then
                Me.YoNQcvDVcg(classificationId) += 1
            Else
                Me.YoNQcvDVcg.Add(classificationId, 1)
            End If
        End Sub

        Friend Sub DecrementClassificationColumnCount(ByVal classificationId As Integer)
            ' Decrementing an id that was never counted is ignored, so the count cannot go below
            ' zero.
            If Not Me.YoNQcvDVcg.ContainsKey(classificationId) Then Return

            ' The entry is removed when its count would reach zero. Presence of a key therefore
            ' always means a count of at least one.
            If Me.YoNQcvDVcg(classificationId) = 1 Then
                Me.YoNQcvDVcg.Remove(classificationId)
            Else
                Me.YoNQcvDVcg(classificationId) -= 1
            End If
        End Sub


        Friend Sub IncrementClassifiedRowView(ByVal classificationId As Integer)
            ' This mirrors the column counts but tracks row views per classification id.
            If Me.pILQevhiXH.ContainsKey(classificationId) Then
                Me.pILQevhiXH(classificationId) += 1
            Else
                Me.pILQevhiXH.Add(classificationId, 1)
            End If
        End Sub

        Friend Sub DecrementClassifiedRowView(ByVal classificationId As Integer)
            ' Unknown ids are ignored, and an entry is removed at its last decrement.
            If Not Me.pILQevhiXH.ContainsKey(classificationId) Then Return

            If Me.pILQevhiXH(classificationId) = 1 Then
                Me.pILQevhiXH.Remove(classificationId)
            Else
                Me.pILQevhiXH(classificationId) -= 1
            End If
        End Sub


        ''' <summary>
        ''' A reaction for the model view before the tables are created or updated (<see cref="UpdateTables"/>).
        ''' </summary>
        ''' <remarks>The purpose is to enable to add or remove potential classifications as they filter the tables as well.</remarks>
        Protected Overridable Sub BeforeCreateTables()

        End Sub

        ''' <summary>
        ''' A reaction for the model view after the tables are created or updated (<see cref="UpdateTables"/>).
        ''' </summary>
        Protected Overridable Sub AfterCreateTables(ByVal inScopeTables As ModelViewInscopeTableCollection)

        End Sub

        Protected Overridable Function GetNewTable(ByVal modelTable As DataModel.Table) As TableView
            Return New TableView(Me, modelTable)
        End Function

        ''' <summary>
        ''' A provider of the (additional) filter that is applied on the table to be in the scope of the model view.
        ''' </summary>
        Protected Overridable Function TableFilter(item As TableView) As Boolean
            ' By default every table passes. Overrides narrow which tables are in scope.
            Return True
        End Function

        Friend Function TableFilteringAllows(ByVal item As TableView) As Boolean
            Return ModelView.IsTableAllowed(Me, item)
        End Function



        Public Function RunQuery(ByVal sample As RowView, ByVal expander As SampleExpander) As RowViewCollection
            Dim result As RowViewCollection
            Dim query As ModelRowQuery
            Dim filter As StringValueQueryItem
            Dim filterTable As TableInstanceQueryItem
            Dim sampleTable As TableView
            Dim column As ColumnView
            Dim identity As IdentityBase
            Dim currentModel As Model
            Dim cellValue As String
            Dim sampleCell As Cell
            Dim isFilterNull As Boolean
            Dim expansionType As SampleExpansionType

            Me.CheckDisposed()

            currentModel = Me.Model
            ' Unlike QueryIsValid, this overload reads expander without a Nothing check, so a
            ' caller must always pass one.
            expansionType = expander.ExpansionType

            If expansionType = SampleExpansionType.None Then
                ' None ignores the expander's identities and returns only the sample itself.
                Return New RowViewCollection(sample)
            ElseIf expansionType = SampleExpansionType.SampleTablesFilteredRows OrElse expansionType = SampleExpansionType.AnyTablesFilteredRows Then
                query = New ModelRowQuery(currentModel)
            ElseIf expansionType = SampleExpansionType.SampleTablesAllRows Then
                ' SampleTablesAllRows also ignores the identities and returns every row of the
                ' sample's table.
                Return New RowViewCollection(sample.Table.GetRows())
            Else
                ' Any other expansion type is rejected, so a new enum value must be handled above
                ' before it can be used.
                Throw New ArgumentException("", "" & expander.ExpansionType.ToString())
            End If

            sampleTable = sample.Table

            ' Only this expansion type restricts the query to the sample's model table.
            ' AnyTablesFilteredRows searches every table of the model.
            If expander.ExpansionType = SampleExpansionType.SampleTablesFilteredRows Then
                filterTable = New TableInstanceQueryItem(sampleTable.ModelTable)
                query.Add(filterTable)
            End If

            ' An empty expander gives an empty result rather than every row, so a query with no
            ' criteria never runs.
            If expander.Count = 0 Then
                isFilterNull = True
            Else
                isFilterNull = False

                For Each identity In expander
                    column = sampleTable.Columns(identity)

                    ' If any identity lacks a column in the sample table, or maps to a non-string
                    ' column, the whole query is abandoned and an empty collection is returned.
                    ' Filters already added for earlier identities are discarded with it.
                    If column Is Nothing OrElse column.DataType <> ColumnType.String Then
                        isFilterNull = True
                        Exit For
                    End If

                    sampleCell = sample.Item(column)

                    ' A null sample cell is matched as an empty string, so it is not skipped.
                    If Not sampleCell.ValueIsNull Then
                        cellValue = DirectCast(sampleCell.Value, StringValue).Value
                    Else
                        cellValue = String.Empty
                    End If

                    filter = New StringValueQueryItem(identity,
                                                      StringOperator.Equal,
                                                      True,
                                                      cellValue)
                    query.Add(filter)
                Next
            End If

            If Not isFilterNull Then
                result = Me.RunQuery(query)
            Else
                Return New RowViewCollection
            End If
            Return result
        End Function

        Public Function RunQuery(ByVal query As ModelRowQueryBase) As RowViewCollection
            Return RunQuery(query, True)
        End Function

    End Class

End Namespace
