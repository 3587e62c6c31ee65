' Resolves a user pick into model rows and actor keys. GetPickSolved calls the actorId overload of
' GetPickedRow to get one sample row, then ExpandPickedRow widens it through the solver's
' expansion settings and keeps only rows that match the expansion target's classifications.
' GetPickedActorKeys turns that row set into actor keys. The reference lookups go the other way:
' from actor keys to the rows that reference them, and from a row to its referenced actor keys.
' Every public method here calls CheckDisposed before doing any work.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Data
Imports Belritro.simplebim.Developer.Core.DataCube.Data.ParameterSampler
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Graphics
Imports Belritro.simplebim.Developer.Core.DataCube.Properties
Imports Belritro.simplebim.Developer.Core.DataCube.Agents
Imports Belritro.simplebim.Developer.Core.DataCube.Data.Filters
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports jalroNia.Core.Application.Utilities
Imports Belritro.simplebim.Developer.Core.Application.Utilities
Imports Belritro.simplebim.Developer.Core.Decimator

Namespace DataModelView
Partial Public MustInherit Class ModelView
    Implements IDisposable
    Implements ReferenceGeometry.IWithAppearance3D
    Implements IComparable(Of ModelView)

#Region " ========================== Row select (Query) ============================= "
    ''' <summary>
    ''' Narrows the candidates to the rows that match the solver's table target and succeeds only
    ''' when exactly one remains. For example, if three candidates come from tables Walls, Walls and
    ''' Slabs and the target's TableKey is Walls, two rows match, so the method writes a trace and
    ''' returns Nothing.
    ''' </summary>
    Protected Overridable Function GetPickedRow(candidates As RowViewCollection, solver As PickSolver) As RowView
        Dim targetItem As TableQueryItem = Nothing
        Dim targetMatches As New RowViewCollection()

        If candidates.Count = 0 Then Return Nothing

        ' DirectCast throws if Target is set but is not a TableQueryItem.
        If solver.Target IsNot Nothing Then targetItem = DirectCast(solver.Target, TableQueryItem)

        If targetItem Is Nothing Then
            ' With no target, every candidate counts as a match, so only a single candidate can
            ' yield a row.
            targetMatches = candidates

        ElseIf TypeOf targetItem Is TableIdentityQueryItem Then
            For Each row In candidates
                If row.Table.Key = DirectCast(targetItem, TableIdentityQueryItem).TableKey Then
                    targetMatches.Add(row)
                End If
            Next
        ElseIf TypeOf targetItem Is TableClassificationQueryItem Then
            For Each row In candidates
                ' Classification membership is tested against the specific row, not only the table
                ' instance.
                If row.Table.Instance.Classification.Contains(DirectCast(targetItem, TableClassificationQueryItem).ClassificationID, row) Then
                    targetMatches.Add(row)
                End If
            Next
        ElseIf TypeOf targetItem Is TableInstanceQueryItem Then
            For Each row In candidates
                If row.Table.Instance.Key = DirectCast(targetItem, TableInstanceQueryItem).TableInstanceKey Then
                    targetMatches.Add(row)
                End If
            Next

        End If

        ' If the target is a TableQueryItem type not handled above, targetMatches stays empty and
        ' the method returns Nothing.
        Dim rowDescriptions As String = ""
        If targetMatches.Count = 0 Then
            Return Nothing
        ElseIf targetMatches.Count > 1 Then
            For Each row As RowView In targetMatches
                If Not String.IsNullOrEmpty(rowDescriptions) Then rowDescriptions &= ", "
                rowDescriptions &= row.Table.Name
            Next
            ' Names are comma-joined, for example "Walls, Walls, Slabs"; a name can repeat when
            ' several matched rows share a table.
            Trace.WriteLine("Failed to identify ONE row from tables: " & rowDescriptions)
            Return Nothing
        Else
            Return targetMatches.First

        End If


    End Function


    ''' <summary>
    ''' Expands the current SelectedRows list to other rows if needed (depending on the query).
    ''' </summary>
    Public Function ExpandPickedRow(sampleRow As RowView, solver As PickSolver) As RowViewCollection
        Dim targets As RowViewCollection
        Dim expandedRows As RowViewCollection
        Dim targetMatch As Boolean

        CheckDisposed()

        ' When no picking is invoked, return the same row:
        If solver Is Nothing Then Return New RowViewCollection(sampleRow)

        ' Without a row target, return the expanded rows as they are:
        If Not solver.Expansion.HasTarget Then
            targets = GetExpandedRows(sampleRow, solver.Expansion)
            Return targets
        End If

        ' The expansion is always computed in full and then filtered, so the row target never
        ' limits what GetExpandedRows returns.
        expandedRows = GetExpandedRows(sampleRow, solver.Expansion)
        targets = New RowViewCollection()

        ' Keep only the expanded rows that match the row target:
        For Each row As RowView In expandedRows
            targetMatch = True

            ' Only a RowViewClassificationQueryItem target filters rows, and a row must contain
            ' every listed classification. Any other target type keeps all expanded rows.
            If TypeOf solver.Expansion.Target Is RowViewClassificationQueryItem Then
                For Each classificationCode As ClassificationBase In DirectCast(solver.Expansion.Target, RowViewClassificationQueryItem).Classifications
                    If Not row.Table.Instance.Classification.Contains(classificationCode, row) Then
                        targetMatch = False
                        Exit For
                    End If
                Next
            End If

            ' targetMatch starts True for each row, so an empty classification list keeps every
            ' row.
            If targetMatch Then targets.Add(row)
        Next

        Return targets
    End Function


    Public Function GetPickSolved(actorId As String, solver As PickSolver) As RowViewCollection
        CheckDisposed()

        Dim sampleRow As RowView = GetPickedRow(actorId, solver)

        ' A failed pick gives an empty collection rather than Nothing, so callers can test Count
        ' directly.
        If sampleRow Is Nothing Then Return New RowViewCollection()

        Return ExpandPickedRow(sampleRow, solver)
    End Function


    Public Function GetPickedActorKeys(actorId As String, solver As PickSolver) As ActorKeyCollection
        CheckDisposed()

        Dim matchedRows = GetPickSolved(actorId, solver)

        If matchedRows.Count = 0 Then Return New ActorKeyCollection()

        Dim expandedRows As New ActorKeyCollection()

        Dim sampleRow As RowView
        For Each sampleRow In matchedRows
            ' Rows that fail IsDefined are skipped, so the key count can be lower than the number
            ' of solved rows.
            If IsDefined(sampleRow) Then
                expandedRows.Add(sampleRow.Actor.Key)
            End If

        Next

        Return expandedRows
    End Function


#End Region

#Region " ========================= New Reference system definitions: ================================= "


    ''' <summary>
    ''' Returns the rows referencing exactly the keys provided
    ''' </summary>
    Public Function GetRowsReferencingActor(key As ActorKey) As RowViewCollection
        CheckDisposed()

        ' The reference store is queried by the exact key value, and GetFilteredInRows then turns
        ' the matched reference values into row views.
        Dim matchedTargets As ReferenceValueList = Me.Model.References.GetRowReferencesByValue(key)

        Return GetFilteredInRows(matchedTargets)
    End Function

    ''' <summary>
    ''' Returns the rows referencing exactly the keys provided
    ''' </summary>
    Public Function GetRowsReferencingActors(keys As ActorKeyCollection) As RowViewCollection
        CheckDisposed()
        Dim matchedTargets As ReferenceValueList = Me.Model.References.GetRowReferencesByValue(keys)

        ' Filter targets per instance option:
        Return GetFilteredInRows(matchedTargets)

    End Function

    ''' <summary>
    ''' Returns the actor keys referenced by the table row
    ''' </summary>
    Public Function GetActorReferencedByRow(row As RowView) As ActorKeyCollection
        Dim actors As ActorKeyCollection
        CheckDisposed()
        actors = New ActorKeyCollection()

        ' A row without an actor gives an empty collection instead of failing on item.Actor.
        If row.HasActor Then AddActorsReferencedByRow(row, actors)

        Return actors
    End Function


    ' Gets the actor ids referenced by a row (or collection of rows)
    Protected Overridable Sub AddActorsReferencedByRow(item As RowView, actors As ActorKeyCollection)
        ' The base implementation adds only the row's own actor key. Overrides can add further
        ' referenced keys into the shared collection.
        actors.Add(item.Actor.Key)
    End Sub


#End Region

#Region " ========================= Ancillary data aggregation functions:  : ================================= "


#End Region


#Region " =================== Classification mapping ======================"
    ' =========================================================================================================================

#End Region


End Class
End Namespace
