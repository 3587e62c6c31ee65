Imports System.Globalization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModelView
Partial Public MustInherit Class ModelView
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

    Private _actor3DRows As ActorRowViewCollection
    Private _actor2DRows As ActorRowViewCollection
    Private _duplicateActorRowCount As Integer

#Region "  Members  "

    ''' <summary>
    ''' With a null exclude this returns the parameterless InScopeActors2D. Otherwise it builds a
    ''' new set from every registered 2D actor row, leaving out rows of the excluded classification.
    ''' It never applies the view filters. With no model it returns an empty collection, not
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property InScopeActors2D(ByVal exclude As ClassificationBase) As Actor2DKeyCollection
        Get
            Dim result As Actor2DKeyCollection
            Me.CheckDisposed()
            If exclude IsNot Nothing Then
                result = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
                If Me.Model IsNot Nothing Then
                    Dim actors As ReferenceGeometry.Actor2DCollection = Me.Model.ReferenceGeometry2D.Actors
                    For Each item As KeyValuePair(Of Integer, RowView) In Me._actor2DRows
                        Dim key As Integer = item.Key
                        Dim row As RowView = item.Value
                        Dim view As DataModelView.TableView = row.Table
                        ' Rows of a table classified with the excluded classification are always
                        ' dropped, whatever their own classification.
                        If view.Classifications.Contains(exclude.Key) Then Continue For
                        ' This drops rows the exclusion classification covers even in part, not
                        ' only rows it covers fully.
                        If view.RowClassifications.HasClassification(exclude, True, row) Then Continue For
                        Dim actor As ReferenceGeometry.Actor2D = Nothing
                        ' A key whose actor is no longer in the model is left out, so every
                        ' returned key resolves to an actor.
                        If Not actors.TryGetActor(key, actor) Then Continue For
                        result.Add(New Identification.Actor2DKey(key))
                    Next
                End If
            Else
                result = Me.InScopeActors2D
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Overridable hook run after the table and row filters. The default keeps every actor, so a
    ''' subclass can only narrow the filtered-in set.
    ''' </summary>
    Protected Overridable Function Actor3DFilter(ByVal key As Actor3DKey, ByVal row As RowView) As Boolean
        Return True
    End Function

    Protected Overridable Function Actor2DFilter(ByVal key As Actor2DKey, ByVal row As RowView) As Boolean
        Return True
    End Function


    ''' <summary>
    ''' This collection represents the filter and it will always return an instance of this
    ''' collection. Even when no filters have been set. This collection represents the set
    ''' of 3D actors which have been filtered as in. When separating actors into 3D and 2D
    ''' actors, this collection represents the 3D actors. When no filters are set, this actor
    ''' collection contains all the 3D actors from the model.
    ''' </summary>
    Public ReadOnly Property FilteredInActors3D() As Actor3DKeyCollection
        Get
            Me.CheckDisposed()
            Dim result As New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
            If Me.Model IsNot Nothing Then
                Dim actors As ReferenceGeometry.Actor3DCollection = Me.Model.ReferenceGeometry3D.Actors
                ' _actor3DRows holds one row per 3D actor key, so each key is added at most once.
                For Each pair As KeyValuePair(Of Integer, RowView) In Me._actor3DRows
                    Dim actor As Actor3D = Nothing
                    Dim row As RowView = pair.Value
                    Dim view As DataModelView.TableView = row.Table
                    ' The checks run cheapest first: table view, then row, then the hook, then the
                    ' model lookup. IsActor3DFilteredIn must apply the same checks in the same
                    ' order, or the set and the single-key test disagree.
                    If Not Me.TableFilteringAllows(view) Then
                        Continue For
                    ElseIf Not view.IsRowFilteredIn(row) Then
                        Continue For
                    ElseIf Not Me.Actor3DFilter(New Actor3DKey(pair.Key), row) Then
                        Continue For
                    ElseIf Not actors.TryGetActor(pair.Key, actor) Then
                        Continue For
                    ElseIf Not actor.HasGeometry Then
                        Continue For
                    End If
                    result.Add(New Actor3DKey(pair.Key))
                Next
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' This collection represents the filter and it will always return an instance of this
    ''' collection. Even when no filters have been set. This collection represents the set
    ''' of 2D actors which have been filtered as in. When separating actors into 3D and 2D
    ''' actors, this collection represents the 2D actors. When no filters are set, this
    ''' actor collection contains all the 2D actors from the model.
    ''' </summary>
    Public ReadOnly Property FilteredInActors2D() As Actor2DKeyCollection
        Get
            Me.CheckDisposed()
            Dim result As New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
            If Me.Model IsNot Nothing Then
                Dim actors As ReferenceGeometry.Actor2DCollection = Me.Model.ReferenceGeometry2D.Actors
                For Each pair As KeyValuePair(Of Integer, RowView) In Me._actor2DRows
                    Dim actor As Actor2D = Nothing
                    Dim row As RowView = pair.Value
                    Dim view As DataModelView.TableView = row.Table
                    If Not Me.TableFilteringAllows(view) Then
                        Continue For
                    ElseIf Not view.IsRowFilteredIn(row) Then
                        Continue For
                    ElseIf Not Me.Actor2DFilter(New Actor2DKey(pair.Key), row) Then
                        Continue For
                    ElseIf Not actors.TryGetActor(pair.Key, actor) Then
                        Continue For
                    End If
                    result.Add(New Actor2DKey(pair.Key))
                Next
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Each actor in the database has a database key which can be uniquely
    ''' identified. Since these keys are unique, it is sufficient to use an
    ''' integer to represents the uniqueness of an actor in the database. It
    ''' is therefore sufficient to represents both 2D and 3D actors with just
    ''' an integer key. Use this method to check if a 2D or 3D actor has been
    ''' filtered as in and use the Actor2DKey or Actor3DKey structure to complete
    ''' the search.
    ''' </summary>
    ''' <param name="actorKeyValue">The actor database key</param>
    Public ReadOnly Property IsActorFilteredIn(ByVal actorKeyValue As Integer) As Boolean
        Get
            Dim result As Boolean
            ' The 3D key test comes first, so a key that passes both tests is treated as 3D. A key
            ' that is neither returns False.
            If Me.Model.IsActor3DKeyValue(actorKeyValue) Then
                result = Me.IsActor3DFilteredIn(New Actor3DKey(actorKeyValue))
            ElseIf Me.Model.IsActor2DKeyValue(actorKeyValue) Then
                result = Me.IsActor2DFilteredIn(New Actor2DKey(actorKeyValue))
            Else
                result = False
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Checks whether the given 3D actor has been filtered in.
    ''' </summary>
    ''' <returns>
    ''' True means the actor has been filtered in. This actor will be part of the 
    ''' model view.
    ''' </returns>
    Public ReadOnly Property IsActor3DFilteredIn(ByVal key As Actor3DKey) As Boolean
        Get
            Dim result As Boolean
            Dim row As RowView = Nothing
            Dim actors As ReferenceGeometry.Actor3DCollection = Nothing
            Dim actor As ReferenceGeometry.Actor3D = Nothing
            Me.CheckDisposed()
            ' A key with no registered row is never filtered in, even if its actor exists in the
            ' model.
            If Me.Model IsNot Nothing AndAlso Me._actor3DRows.TryGetValue(key.Value, row) Then
                actors = Me.Model.ReferenceGeometry3D.Actors
                If Not Me.TableFilteringAllows(row.Table) Then
                    result = False
                ElseIf Not row.Table.IsRowFilteredIn(row) Then
                    result = False
                ElseIf Not Me.Actor3DFilter(key, row) Then
                    result = False
                ElseIf Not actors.TryGetActor(key, actor) Then
                    result = False
                Else
                    result = actor.HasGeometry
                End If
            Else
                result = False
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Checks whether the given 2D actor has been filtered in.
    ''' </summary>
    ''' <returns>
    ''' True means the actor has been filtered in. This actor will be part of the 
    ''' model view.
    ''' </returns>
    Public ReadOnly Property IsActor2DFilteredIn(ByVal key As Actor2DKey) As Boolean
        Get
            Dim result As Boolean
            Dim row As RowView = Nothing
            Dim actors As ReferenceGeometry.Actor2DCollection = Nothing
            Dim actor As ReferenceGeometry.Actor2D = Nothing
            Me.CheckDisposed()
            If Me.Model IsNot Nothing AndAlso Me._actor2DRows.TryGetValue(key.Value, row) Then
                actors = Me.Model.ReferenceGeometry2D.Actors
                If Not Me.TableFilteringAllows(row.Table) Then
                    result = False
                ElseIf Not row.Table.IsRowFilteredIn(row) Then
                    result = False
                ElseIf Not Me.Actor2DFilter(key, row) Then
                    result = False
                Else
                    ' For 2D, existing in the model is the last condition. This matches
                    ' FilteredInActors2D, which does not require geometry.
                    result = actors.TryGetActor(key, actor)
                End If
            Else
                result = False
            End If
            Return result
        End Get
    End Property

#End Region


    Private Function TryRegisterActorRow(ByVal keyValue As Integer, ByVal row As RowView, ByVal rows As ActorRowViewCollection) As Boolean
        Dim existing As RowView = Nothing
        ' The first row registered for a key is kept. A later duplicate is rejected, and the
        ' method returns False without replacing it.
        If rows.TryGetValue(keyValue, existing) Then
            ' The _duplicateActorRowCount count limits trace output. Duplicates 1 to 99 each write both view
            ' names, the 100th writes one summary line, and later ones write nothing.
            Me._duplicateActorRowCount += 1
            If Me._duplicateActorRowCount = MaxRowCounter Then
                Trace.WriteLine("Code" & MaxRowCounter.ToString())
            ElseIf Me._duplicateActorRowCount < MaxRowCounter Then
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Code {0} {1}", existing.Table.Name, row.Table.Name))
            End If
            Return False
        End If
        ' TryAdd is only reached when the key was absent, so its result reports the add itself.
        Return rows.TryAdd(keyValue, row)
    End Function

    Public Function GetActorMotherRow(ByVal keyValue As Integer) As RowView
        Me.CheckDisposed()
        ' The model decides whether the integer is a 3D or a 2D key. A key that is neither returns
        ' Nothing rather than throwing.
        If Me.Model.IsActor3DKeyValue(keyValue) Then
            Return Me.FindMotherRow(keyValue, Me._actor3DRows)
        ElseIf Me.Model.IsActor2DKeyValue(keyValue) Then
            Return Me.FindMotherRow(keyValue, Me._actor2DRows)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetActor3DMotherRow(ByVal key As Actor3DKey) As RowView
        Me.CheckDisposed()
        Return Me.FindMotherRow(key.Value, Me._actor3DRows)
    End Function

    Public Function GetActor2DMotherRow(ByVal key As Actor2DKey) As RowView
        Me.CheckDisposed()
        Return Me.FindMotherRow(key.Value, Me._actor2DRows)
    End Function

    Private Function FindMotherRow(ByVal keyValue As Integer, ByVal rows As ActorRowViewCollection) As RowView
        Dim row As RowView = Nothing
        ' A key with no registered row yields Nothing.
        If rows.TryGetValue(keyValue, row) Then
            Return row
        End If
        Return Nothing
    End Function

    Public Function GetActorMotherRows(ByVal actors As ActorKeyValueCollection) As RowViewCollection
        Me.CheckDisposed()
        ' The 3D rows form the result. The 2D rows are then merged into it through Update.
        Dim result As RowViewCollection = Me.GetActor3DMotherRows(actors.GetActor3DKeys(Me.Model))
        result.Merge(Me.GetActor2DMotherRows(actors.GetActor2DKeys(Me.Model)))
        Return result
    End Function


    ''' <summary>
    ''' This collection combines the FilteredInActors3D collection together
    ''' with the FilteredInActors2D collection. Therefore, the collection
    ''' can contain both 3D actors and 2D actors. This is the collection that
    ''' can be used by MVC applications when applying filters, in most cases,
    ''' application does not care about the result storage type, it only cares
    ''' about the result. In case application cares about storage, application
    ''' can cast the returned 3D actor to a 3D actor and the 2D actor to a 2D
    ''' actor. This terminology also applies for the other filtering collections.
    ''' </summary>
    Public ReadOnly Property FilteredInActors() As ActorKeyValueCollection
        Get
            ' This builds a new combined collection on each call, which re-runs both the 3D and
            ' the 2D filter loops.
            Return New ActorKeyValueCollection(Me.FilteredInActors3D, Me.FilteredInActors2D)
        End Get
    End Property
End Class
End Namespace
