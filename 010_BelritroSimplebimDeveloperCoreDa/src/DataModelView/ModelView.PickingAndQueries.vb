Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Keys = Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
Partial Public MustInherit Class ModelView
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of ModelView)


    ''' <summary>
    ''' Runs the specified query against the inscope tables and returns the actor rows present
    ''' in the inscope tables.
    ''' </summary>
    ''' <param name="query">the query (should be a row query of type actor2D, actor3D or group3D).</param>
    ''' <returns>the actor rows</returns>
    Public Function RunQueryInScope(query As ModelRowQueryBase) As RowViewCollection
        ' Rows outside the filtered-in tables are still returned here when they are in scope.
        Return RunQueryInScopeOrFilteredIn(query, False)
    End Function

    ''' <summary>
    ''' Runs the specified query against either the in filtered in tables or the inscope tables and returns the actor rows present
    ''' in these tables
    ''' </summary>
    ''' <param name="query">the query (should be a row query of type actor2D, actor3D or group3D).</param>
    ''' <param name="runOnFilteredIn">if set to <c>true</c>, run the query on filtered in tables else run the query on in scope tables.</param>
    ''' <returns>the actor rows</returns>
    Private Function RunQueryInScopeOrFilteredIn(query As Query.ModelRowQueryBase, runOnFilteredIn As Boolean) As RowViewCollection
        ' A filtered-in row view takes priority. The in-scope tables are consulted only when the
        ' row is missing from the filtered-in tables and runOnFilteredIn is False.
        Me.CheckDisposed()
        Dim result As New RowViewCollection
        'Get the top level rows
        Dim allRows As RowCollection = Global.Belritro.Simplebim.Developer.Core.DataCube.Query.Engine.Run(query)
        ' Result order follows the order of the model query. Rows whose table has no table view
        ' here are skipped without error.
        For Each row As Row In allRows
            Dim tableView As TableView =
                     Me.FilteredInTables.Item(row.Table.Key)
            Dim tableRowView As RowView = Nothing
            If tableView IsNot Nothing Then
                tableView.FilteredInRows.TryGetRow(row, tableRowView)
            End If
            If tableRowView IsNot Nothing Then
                result.Add(tableRowView)
            Else
                ' With runOnFilteredIn set, a row that is not filtered in is dropped, even when it
                ' is in scope.
                If Not runOnFilteredIn Then
                    'Row is not filtered in, do thest whether it is in scope
                    tableView = Me.InScopeTables(row.Table.KeyValue)
                    If tableView IsNot Nothing Then
                        ' The row view comes from InScopeRows, not Item. A table can be in scope
                        ' while the given row is not, and that row is skipped.
                        tableView.InScopeRows.TryGetRow(row, tableRowView)
                        If tableRowView IsNot Nothing Then
                            result.Add(tableRowView)
                        End If
                    End If
                End If

            End If
        Next
        Return result
    End Function


#Region "Get pick candidate rows"


    ''' <summary>
    ''' Return the rows that present a valid pick candidate.
    ''' </summary>
    ''' <param name="actorId">the actor id.</param>
    ''' <returns>the pick candidate rows.</returns>
    ''' <remarks>the candidate rows are rows who refer to the actor with the specified id <b>and</b> present the highest level
    ''' in the dataset (this method will expand the rows that are found).</remarks>
    Public Function GetPickCandidateRows(ByVal actorId As String) As RowViewCollection
        Dim result As RowViewCollection
        Dim key As Integer
        Me.CheckDisposed()
        ' An actor id that cannot be turned into a key gives an empty collection, not an
        ' exception.
        If Helper.TryGetKeyValue(actorId, key) Then
            result = GetPickCandidateRows(key)
        Else
            result = New RowViewCollection
        End If
        Return result
    End Function

    ''' <summary>
    ''' Return the rows that present a valid pick candidate.
    ''' </summary>
    ''' <param name="actorKeyValue">the actor id.</param>
    ''' <returns>the pick candidate rows.</returns>
    ''' <remarks>the candidate rows are rows who refer to the actor with the specified id <b>and</b> present the highest level
    ''' in the dataset (this method will expand the rows that are found).</remarks>
    Public Function GetPickCandidateRows(ByVal actorKeyValue As Integer) As RowViewCollection
        Dim result As RowViewCollection
        Me.CheckDisposed()
        ' The 3D check runs first. A key value known as both a 3D and a 2D actor is always treated
        ' as 3D.
        If Model.IsActor3DKeyValue(actorKeyValue) Then
            Return GetPickCandidate3DRows(New Actor3DKey(actorKeyValue))
        ElseIf Model.IsActor2DKeyValue(actorKeyValue) Then
            Return GetPickCandidate2DRows(New Actor2DKey(actorKeyValue))
        Else
            ' A key value unknown to the model as either kind of actor gives an empty collection.
            result = New RowViewCollection
        End If
        Return result
    End Function

    ''' <summary>
    ''' Return the rows that present a valid pick candidate for a 3D actor key.
    ''' </summary>
    ''' <param name="key">the actor 3D key.</param>
    ''' <returns>the pick candidate rows.</returns>
    ''' <remarks>the candidate rows are rows who refer to the actor with the specified id <b>and</b> present the highest level
    ''' in the dataset (this method will <b>not</b> expand the rows that are found).</remarks>
    Protected Overridable Function GetPickCandidate3DRows(ByVal key As Identification.Actor3DKey) As RowViewCollection
        'If the actor is found in an external model it is by default not picakable in this model.
        'To prevent this split-merge is applied on the nested model in such a way that only the nested model
        'is available. And the main model tables are removed from the dataset.
        Dim refValueList As ReferenceValueList =
            Me.Model.GetRowsReferencingActor3D(key)
        ' Only references that resolve to rows in this view are kept, so the result can be empty
        ' even when the model references the actor.
        Return GetFilteredInRowCollection(refValueList)
    End Function
    ''' <summary>
    ''' Return the rows that present a valid pick candidate for a 2D actor key.
    ''' </summary>
    ''' <param name="key">the actor 2D key.</param>
    ''' <returns>the pick candidate rows.</returns>
    ''' <remarks>the candidate rows are rows who refer to the actor with the specified id <b>and</b> present the highest level
    ''' in the dataset (this method will <b>not</b> expand the rows that are found).</remarks>
    Protected Overridable Function GetPickCandidate2DRows(ByVal key As Identification.Actor2DKey) As RowViewCollection
        Dim refValueList As ReferenceValueList =
              Me.Model.GetRowsReferencingActor2D(key)
        Return GetFilteredInRowCollection(refValueList)
    End Function
#End Region

#Region "Get picked rows"
    ''' <summary>
    ''' Return the picked rows for the specified actor id.
    ''' </summary>
    ''' <param name="actorId">the actor id.</param>
    ''' <param name="solver">the solver to use when one needs to make a choice
    ''' when multiple candidate rows are found.</param>
    ''' <returns>a picked row, or nothing if a row could not be picked.</returns>
    Public Function GetPickedRow(ByVal actorId As String, ByVal solver As IPickSolver) As RowView
        Dim result As RowView
        Dim key As Integer
        Me.CheckDisposed()
        ' An id that cannot be turned into a key gives Nothing, the same result as a failed pick.
        If Helper.TryGetKeyValue(actorId, key) Then
            result = Me.GetPickedRow(key, solver)
        Else
            result = Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' Return the picked rows for the specified actor id.
    ''' </summary>
    ''' <param name="actorKeyValue">the actor key value.</param>
    ''' <param name="solver">the solver to use when one needs to make a choice
    ''' when multiple candidate rows are found.</param>
    ''' <returns>a picked row, or nothing if a row could not be picked.</returns>
    Public Function GetPickedRow(ByVal actorKeyValue As Integer, ByVal solver As IPickSolver) As RowView
        Me.CheckDisposed()
        Dim candidates As RowViewCollection = Me.GetPickCandidateRows(actorKeyValue)
        ' The candidates go to the solver even when the collection is empty. The solver decides
        ' what an empty set yields.
        Return Me.GetPickedRow(candidates, solver)
    End Function

    ''' <summary>
    ''' Return a picked row from the pick candidates.
    ''' </summary>
    ''' <param name="candidates">the pick candidates.</param>
    ''' <param name="solver">the solver to use to select one row from the candidates if necessary.</param>
    ''' <returns>the picked row (should return nothing if the picking could not be solved).</returns>
    Protected Overridable Function GetPickedRow(ByVal candidates As RowViewCollection,
                                   ByVal solver As IPickSolver) As RowView
        Dim pickedRow As RowView
        ' Any exception from the solver, including one from a Nothing solver, is logged at info
        ' level and turned into Nothing. Callers treat this as "nothing picked".
        Try
            pickedRow = solver.GetPickedRow(candidates)
        Catch e As Exception
            JalroNia.Core.Common.Log.ReportInfo(JalroNia.Core.Localization.LocaleResourceHelper.GetMessage(3020), e)
            pickedRow = Nothing
        End Try
        Return pickedRow
    End Function
#End Region

#Region "Expand picked row"


    ''' <summary>
    ''' Expand a picked row.
    ''' </summary>
    ''' <param name="sampleRow">the sample row (should be already available in the model view).</param>
    ''' <param name="solver">the solver.</param>
    ''' <returns>the row that are obtained by expanding the sample row</returns>
    Public Function ExpandPickedRow(ByVal sampleRow As RowView, ByVal solver As IPickSolver) As RowViewCollection
        Me.CheckDisposed()
        Dim result As RowViewCollection
        ' A failing expansion is logged and yields an empty collection, so callers never see the
        ' solver's exception.
        Try
            result = solver.ExpandPickedRow(sampleRow)
        Catch e As Exception
            JalroNia.Core.Common.Log.ReportInfo(JalroNia.Core.Localization.LocaleResourceHelper.GetMessage(3072), e)
            result = New RowViewCollection()
        End Try
        Return result
    End Function


#End Region


#Region "GetPickSolved/GetPickedActor2DKeys/GetPickedActor3DKeys"

    ''' <summary>
    ''' Gets the pick solved rows. Consider the given row to pick in the model view
    ''' If multiple rows present a valid pick setiuation,
    ''' Retrieve all other rows that presents a valid pick situation and consider them as picked.
    ''' </summary>
    ''' <param name="actorId">the sample actor id to search for.</param>
    ''' <param name="solver">the solver.</param>
    ''' <returns>RowViewCollection.</returns>
    Public Function GetPickSolved(ByVal actorId As String, ByVal solver As IPickSolver) As RowViewCollection
        Dim result As RowViewCollection
        Dim key As Integer
        Me.CheckDisposed()
        If Helper.TryGetKeyValue(actorId, key) Then
            result = Me.GetPickSolved(key, solver)
        Else
            result = New RowViewCollection
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the pick solved rows. Consider the given actor to pick in the model view
    ''' If multiple rows present a valid pick setiuation,
    ''' Retrieve all other rows that presents a valid pick situation and consider them as picked.
    ''' </summary>
    ''' <param name="actorKeyValue">the sample actor key value to search for.</param>
    ''' <param name="solver">the solver.</param>
    ''' <returns>RowViewCollection.</returns>
    Public Function GetPickSolved(ByVal actorKeyValue As Integer, ByVal solver As IPickSolver) As RowViewCollection
        Dim result As RowViewCollection
        Me.CheckDisposed()
        ' The same solver first picks one sample row and then expands it. When no row is picked,
        ' the solver is not asked to expand.
        Dim sampleRow As RowView = Me.GetPickedRow(actorKeyValue, solver)
        If sampleRow IsNot Nothing Then
            Return Me.ExpandPickedRow(sampleRow, solver)
        Else
            result = New RowViewCollection()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the pick solved actor ids.
    ''' </summary>
    ''' <param name="actorId">The actor id.</param>
    ''' <param name="solver">The solver.</param>
    ''' <returns>ActorIdCollection.</returns>
    Function GetPickedActorKeyValues(ByVal actorId As String, ByVal solver As IPickSolver) As ActorKeyValueCollection
        Dim result As ActorKeyValueCollection
        Dim key As Integer
        ' An id that cannot be turned into a key gives an empty collection.
        If Helper.TryGetKeyValue(actorId, key) Then
            Return Me.GetPickedActorKeyValues(key, solver)
        Else
            result = New ActorKeyValueCollection()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the pick solved actor ids.
    ''' </summary>
    ''' <param name="actorKeyValue">The actor key value.</param>
    ''' <param name="solver">The solver.</param>
    ''' <returns>ActorIdCollection.</returns>
    Function GetPickedActorKeyValues(ByVal actorKeyValue As Integer, ByVal solver As IPickSolver) As ActorKeyValueCollection
        Dim result As ActorKeyValueCollection
        ' 3D keys win. The 2D keys are only looked up when the pick produced no row with a 3D
        ' actor.
        Dim actor3dKeys As Actor3DKeyCollection = GetPickedActor3DKeys(actorKeyValue, solver)
        If actor3dKeys.Count > 0 Then
            result = New ActorKeyValueCollection(actor3dKeys)
        Else
            ' This repeats the whole pick and expand for the same key value, so the solver is
            ' called a second time.
            result = New ActorKeyValueCollection(GetPickedActor2DKeys(actorKeyValue, solver))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the pick solved actor3 d keys.
    ''' </summary>
    ''' <param name="actorId">The actor id.</param>
    ''' <param name="solver">The solver.</param>
    ''' <returns>Actor3DKeyCollection.</returns>
    Function GetPickedActor3DKeys(ByVal actorId As String, ByVal solver As IPickSolver) As Actor3DKeyCollection
        Dim result As Actor3DKeyCollection
        Dim key As Integer
        Me.CheckDisposed()
        If Helper.TryGetKeyValue(actorId, key) Then
            Return Me.GetPickedActor3DKeys(key, solver)
        Else
            result = New Actor3DKeyCollection
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the pick solved actor3 d keys.
    ''' </summary>
    ''' <param name="actorKeyValue">The actor key value.</param>
    ''' <param name="solver">The solver.</param>
    ''' <returns>Actor3DKeyCollection.</returns>
    Function GetPickedActor3DKeys(ByVal actorKeyValue As Integer, ByVal solver As IPickSolver) As Actor3DKeyCollection
        Me.CheckDisposed()
        ' The 3D actor keys of each expanded row are added. Rows with only 2D actors, or none,
        ' add nothing.
        Dim result As New Actor3DKeyCollection
        Dim rows As RowViewCollection = Me.GetPickSolved(actorKeyValue, solver)
        ' When nothing was picked or the expansion was empty, the loop is skipped and an empty
        ' collection is returned.
        If rows.Count = 0 Then
            'No candidates found with the given key, return empty collection
            Return New Actor3DKeyCollection
        End If
        For Each row As RowView In rows
            If row.ModelRow.HasActors3D Then
                For Each key As Actor3DKey In row.ModelRow.ReferenceGeometry3D.ActorKeys
                    result.Add(key)
                Next
            End If
        Next

        Return result
    End Function


    ''' <summary>
    ''' Overload for a string actor id. An id that cannot be turned into a key gives an empty
    ''' collection.
    ''' </summary>
    Function GetPickedActor2DKeys(ByVal actorId As String,
                                  ByVal solver As IPickSolver) As Actor2DKeyCollection
        Dim result As Actor2DKeyCollection
        Dim key As Integer
        Me.CheckDisposed()
        If Helper.TryGetKeyValue(actorId, key) Then
            Return Me.GetPickedActor2DKeys(key, solver)
        Else
            result = New Actor2DKeyCollection
        End If
        Return result
    End Function

    ''' <summary>
    ''' Expands the pick for the key value and collects the 2D actor keys of the resulting rows.
    ''' </summary>
    Function GetPickedActor2DKeys(ByVal actorKeyValue As Integer,
                                  ByVal solver As IPickSolver) As Actor2DKeyCollection
        Me.CheckDisposed()
        Dim result As New Actor2DKeyCollection
        Dim rows As RowViewCollection = Me.GetPickSolved(actorKeyValue, solver)
        If rows.Count = 0 Then
            Return New Actor2DKeyCollection
        End If
        For Each row As RowView In rows
            ' Rows without a 2D actor are skipped. The result can therefore be empty even when
            ' rows were picked.
            If row.ModelRow.HasActors2D Then
                For Each key As Actor2DKey In row.ModelRow.ReferenceGeometry2D.ActorKeys
                    result.Add(key)
                Next
            End If
        Next

        Return result
    End Function

#End Region

#Region "Get rows referencing an actor"
    ''' <summary>
    ''' Runs a query on the inscope tables of the modelview that collects all rows referencing the given actor
    ''' </summary>
    ''' <param name="actorKeyValue">the actor key value.</param>
    ''' <remarks>Only rows within the model view are considered.
    ''' Note that this function could return multiple rows for the same actors: one for each property defined on the table that refers to actors
    ''' It has the option to run in scope or filtered in
    ''' </remarks>
    Public Function GetRowsReferencingActor(actorKeyValue As System.Int32) As RowViewCollection
        Me.CheckDisposed()
        'Get the top level rows
        Dim refValueList As ReferenceValueList = Me.Model.GetRowsReferencingActor(actorKeyValue)
        Return GetFilteredInRowCollection(refValueList)
    End Function

    ''' <summary>
    ''' Runs a query on the inscope tables and the filtered in tables to determine all rows that reference the actor with the given actorId.
    ''' </summary>
    ''' <param name="key">the actor id.</param>
    ''' <returns>a collection of rows.</returns>
    ''' <remarks>Only rows within the model view are considered.
    ''' Note that this function could return multiple rows for the same actors: one for each property defined on the table that refers to actors
    ''' It has the option to run in scope or filtered in
    ''' </remarks>
    Public Function GetRowsReferencingActor3D(ByVal key As Identification.Actor3DKey) As RowViewCollection
        Me.CheckDisposed()
        'Get the top level rows
        Dim refValueList As ReferenceValueList = Me.Model.GetRowsReferencingActor3D(key)
        Return GetFilteredInRowCollection(refValueList)
    End Function
    ''' <summary>
    ''' Runs a query on the inscope tables and the filtered in tables to determine all rows that reference the actor with the given actorId.
    ''' </summary>
    ''' <param name="key">the actor id.</param>
    ''' <returns>a collection of rows.</returns>
    ''' <remarks>Only rows within the model view are considered.
    ''' Note that this function could return multiple rows for the same actors: one for each property defined on the table that refers to actors
    ''' It has the option to run in scope or filtered in
    ''' </remarks>
    Public Function GetRowsReferencingActor2D(ByVal key As Identification.Actor2DKey) As RowViewCollection
        Me.CheckDisposed()
        'Get the top level rows
        Dim refValueList As ReferenceValueList = Me.Model.GetRowsReferencingActor2D(key)
        Return GetFilteredInRowCollection(refValueList)
    End Function

#End Region

End Class

End Namespace
