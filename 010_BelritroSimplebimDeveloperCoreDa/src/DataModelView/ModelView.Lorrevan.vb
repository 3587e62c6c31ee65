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

        Private _collectEventsWhileSuspended As Boolean
        Private _eventsCollectedWhileSuspended As ModelViewChangeEventArgs

        Friend Sub OnEventRowViewGroupFilteredInCleared()
            Dim args As RowViewGroupFilteredInClearedEventArgs

            ' While events are suspended, this event is dropped unless _collectEventsWhileSuspended is set. In that
            ' case it is stored in _eventsCollectedWhileSuspended instead of being raised.
            If IsSuspendedEvents AndAlso Not _collectEventsWhileSuspended Then Return

            args = New RowViewGroupFilteredInClearedEventArgs

            If Not IsSuspendedEvents Then
                RaiseEvent RowViewGroupFilteredInCleared(Me, args)
            Else
                _eventsCollectedWhileSuspended.Add(args)
            End If

        End Sub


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
                inScopeTable.SetModelTable(modelTable)
            End If
        End Sub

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


        Friend Function TableFilteringAllows(ByVal item As TableView) As Boolean
            Return TableFilter(item)
        End Function



        Public Function RunQuery(ByVal query As ModelRowQueryBase) As RowViewCollection
            Return RunQueryInScopeOrFilteredIn(query, True)
        End Function

    End Class

End Namespace
