' Lets a model view hold back its change notifications while it is being linked to another object
' or while its configuration is being updated. Held-back notifications are either dropped or
' collected into one batch that is sent at the end. Two separate flags, one for general suspension
' and one for configuration updates, together make up IsSuspendedEvents. Each Raise method checks
' that property and then raises its own event, adds its event arguments to the shared
' ModelViewChangeEventArgs batch, or does nothing when collection is off. SuspendEvents is paired
' with ResumeEvents, and SuspendConfigurationChangedEvent with ResumeConfigurationChangedEvent.
' Each resume call releases a non-empty batch as a single ModelViewChanged event.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.SimpleDataModel

Namespace DataModelView
    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements IWithAppearance3D, IWithAppearance2D
        Implements IComparable(Of ModelView)
#Region "FIELDS"

        Private _eventsSuspended As Boolean 'eventy jsou dočasně zastaveny
        Private _configurationChangedSuspended As Boolean 'probíhá aktualizace konfigurace
        ''' <summary>
        ''' When events are suspended and this is False, the Raise methods discard their events
        ''' entirely instead of queuing them.
        ''' </summary>
        Private _suspendedEventsCollected As Boolean 'true, pokud zastavené eventy mají být sbírány a vyvolány na konci
        ''' <summary>
        ''' Set to a new batch when collection starts, and set back to Nothing once the batch has
        ''' been raised as ModelViewChanged.
        ''' </summary>
        Private _modelViewChangeEvents As ModelViewChangeEventArgs 'evidované změny pohledu

#End Region

#Region "EVENTS"

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Vrátí true, pokud je spuštěna aktualizace konfigurace nebo je daný pohled provázán s jiným pohledem a je dočasně vypnuto vyvolávání eventů
        ''' </summary>
        Public ReadOnly Property IsSuspendedEvents As Boolean
            Get
                CheckDisposed()
                ' True while either kind of suspension is active, so a running configuration
                ' update holds events back even if SuspendEvents was never called.
                Return _eventsSuspended Or _configurationChangedSuspended
            End Get
        End Property

#End Region

#Region "PUBLIC METHODS - zastavení a spuštění vysílání eventů"

        Public Sub ModelViewConfigurationChanged()
            CheckDisposed()
            ' Works like ResumeEvents(True): it lifts the general suspension, raises
            ' ConfigurationChanged unless a configuration update still suspends events, and then
            ' flushes any collected batch.
            ResumeEvents(True)

        End Sub

        ''' <summary>
        ''' Dočasně zastaví vysílání eventů a jejich sbírání. Provádí se před provázáním s jiným objektem.
        ''' </summary>
        ''' <param name="collectEvents"></param>
        Public Sub SuspendEvents(ByVal collectEvents As Boolean)
            CheckDisposed()
            ' Suspension starts even when collectEvents is False; in that case every Raise method
            ' discards its event until ResumeEvents is called.
            _eventsSuspended = True
            If collectEvents Then 'události se budou zachytávat
                ' A batch still being collected from an earlier suspension is kept, so its
                ' changes are sent together with the new ones.
                If Not _suspendedEventsCollected Then
                    _modelViewChangeEvents = New ModelViewChangeEventArgs
                End If
                _suspendedEventsCollected = True
            End If
        End Sub

        ''' <summary>
        ''' Provádí se po ukončení aktualizace konfigurace.
        ''' </summary>
        Public Sub ResumeEvents(ByVal configurationChanged As Boolean)
            CheckDisposed()
            ' The flag is cleared before the configuration event, so
            ' RaiseModelViewConfigurationChanged can raise it now unless a configuration update is
            ' still in progress.
            _eventsSuspended = False
            If configurationChanged Then
                ' The configuration event always goes out before the batched ModelViewChanged
                ' event.
                RaiseModelViewConfigurationChanged()
            End If
            If _suspendedEventsCollected Then
                _suspendedEventsCollected = False
                If Not _modelViewChangeEvents Is Nothing Then
                    ' An empty batch raises nothing and stays assigned, but the next collecting
                    ' suspension replaces it because the collection flag is now False.
                    If _modelViewChangeEvents.ModelViewChangeEvents.Count > 0 Then
                        RaiseEvent ModelViewChanged(Me, _modelViewChangeEvents)
                        _modelViewChangeEvents = Nothing
                    End If
                End If
            End If

        End Sub

        Friend Sub SuspendConfigurationChangedEvent(ByVal collectEvents As Boolean)

            _configurationChangedSuspended = True
            If collectEvents Then
                ' Unlike SuspendEvents, this always starts a new batch, so changes already
                ' collected by an earlier suspension are dropped.
                _modelViewChangeEvents = New ModelViewChangeEventArgs
                _suspendedEventsCollected = True
            Else
                ' Without collection, any pending batch is cleared and every event raised during
                ' the update is discarded.
                _suspendedEventsCollected = False
                _modelViewChangeEvents = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Ukončí aktualizaci konfigurace a uvolní zásobník neaktualizovaných událostí.
        ''' </summary>
        Friend Sub ResumeConfigurationChangedEvent()
            ' Only the configuration flag is cleared; if SuspendEvents is also in effect,
            ' IsSuspendedEvents stays True.
            _configurationChangedSuspended = False
            If _suspendedEventsCollected Then
                _suspendedEventsCollected = False
                ' The batch is raised only if it holds at least one change, but it is reset to
                ' Nothing in both cases.
                If _modelViewChangeEvents.ModelViewChangeEvents.Count > 0 Then
                    RaiseEvent ModelViewChanged(Me, _modelViewChangeEvents)
                End If
                _modelViewChangeEvents = Nothing
            End If
        End Sub

        Protected Sub RaiseBeforeModelViewConfigurationChanged()
            ' This event is dropped while suspended and is never added to the batch.
            If Not IsSuspendedEvents Then
                RaiseEvent BeforeConfigurationChange(Me, New EventArgs)
            End If
        End Sub

#End Region

#Region "PROTECTED METHODS - vyvolávání eventů"

        ''' <summary>
        ''' Vyvolá event při zjištění, že se změnila konfigurace modelView. 
        ''' </summary>
        Protected Sub RaiseModelViewConfigurationChanged()
            ' The _configurationChanged flag is set before the suspension check, so it records the
            ' change even when the event itself is held back.
            _configurationChanged = True
            If Not IsSuspendedEvents Then
                RaiseEvent ConfigurationChanged(Me, New EventArgs)
            End If
        End Sub

        Protected Sub RaiseReferenceGeometryChanged()
            If Not IsSuspendedEvents Then
                RaiseEvent ReferenceGeometryChanged(Me, New EventArgs)
            End If
        End Sub


#End Region

#Region "INTERNAL METHODS - vyvolávání eventů tabulek, klasifikací a sloupců"

        Friend Sub RaiseTableViewAdded(ByVal tv As TableView)
            Dim e As TableViewAddedEventArgs = Nothing

            ' Returns before building arguments when suspended without collection, so arguments
            ' are built only when they will be raised or queued.
            If IsSuspendedEvents Then
                If Not _suspendedEventsCollected Then
                    Exit Sub
                End If
            End If

            ' IsFilteredIn is read now, so a queued event carries the filter state from the moment
            ' the table view was added, not from when the batch is released.
            e = New TableViewAddedEventArgs(tv, tv.IsFilteredIn)

            ' Reaching this point while suspended means collection is on, because the earlier
            ' guard returned otherwise, so the arguments go into the batch.
            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(e)
                Exit Sub
            Else
                RaiseEvent TableViewAdded(Me, e)
            End If

        End Sub

        Friend Sub RaiseTableViewRemoved(ByVal tableId As Integer, ByVal criteriaChanged As Boolean)
            Dim e As TableViewRemovedEventArgs = Nothing

            If IsSuspendedEvents Then
                If Not _suspendedEventsCollected Then
                    Exit Sub
                End If
            End If

            ' Only the table id is available here, so it is wrapped in a TableKey for the event
            ' arguments.
            e = New TableViewRemovedEventArgs(New TableKey(tableId), criteriaChanged)

            If IsSuspendedEvents Then
                Me._modelViewChangeEvents.Add(e)
                Exit Sub
            Else
                RaiseEvent TableViewRemoved(Me, e)
            End If


        End Sub

        Friend Sub RaiseTableClassificationAdded(ByVal classification As ClassificationBase, tv As TableView)

            If IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    ' The third argument True marks an addition; RaiseTableClassificationRemoved
                    ' passes False with the same argument type.
                    Me._modelViewChangeEvents.Add(New TableViewClassificationEventArgs(classification, tv, True))
                End If
            Else
                RaiseEvent TableClassificationAdded(Me, New TableViewClassificationEventArgs(classification, tv, True))
            End If

        End Sub

        Friend Sub RaiseTableClassificationRemoved(ByVal classification As ClassificationBase, tv As TableView)

            If IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    _modelViewChangeEvents.Add(New TableViewClassificationEventArgs(classification, tv, False))
                End If
            Else
                RaiseEvent TableClassificationRemoved(Me, New TableViewClassificationEventArgs(classification, tv, False))
            End If

        End Sub

        Friend Sub RaiseTableShowGroup(ByVal tv As TableView, ByVal showGroupsChanged As Boolean)
        End Sub

        ''' <summary>
        ''' Metoda, která vyvolává event, když se mění sloupec view, ze kterého se nahrávají hodnoty v jedné tabulce
        ''' </summary>
        ''' <param name="oldColumnView"></param>
        ''' <param name="newColumnView"></param>
        Friend Sub RaiseTableDefaultColumnChanged(ByVal oldColumnView As ColumnView, ByVal newColumnView As ColumnView)
            ' The old and new column views travel in one argument, so a handler sees the switch as
            ' a single change, whether it is raised directly or taken from the batch.
            If IsSuspendedEvents Then
                If _suspendedEventsCollected Then
                    _modelViewChangeEvents.Add(New TableViewDefaultColumnChangedEventArgs(oldColumnView, newColumnView))
                End If
            Else
                RaiseEvent TableDefaultColumnChanged(Me, New TableViewDefaultColumnChangedEventArgs(oldColumnView, newColumnView))
            End If
        End Sub

        Friend Sub RaiseColumnViewAdded(column As ColumnView)
            Dim e As ColumnViewAddedEventArgs

            If IsSuspendedEvents Then
                If Not _suspendedEventsCollected Then
                    Exit Sub
                End If
            End If

            ' The table key, the column key and the column's filter state in its table are
            ' captured at the moment of addition.
            e = New ColumnViewAddedEventArgs(column.Table.Key, column.Key, column.Table.IsColumnFilteredIn(column))

            If IsSuspendedEvents Then
                Me._modelViewChangeEvents.Add(e)
                Exit Sub
            Else
                RaiseEvent ColumnViewAdded(Me, e)
            End If
        End Sub

        Friend Sub RaiseColumnViewRemoved(ByVal tableId As Integer, ByVal columnId As Integer, ByVal criteriaChanged As Boolean)

            If IsSuspendedEvents Then
                If Not _suspendedEventsCollected Then
                    Exit Sub
                End If
            End If

            ' As with table removal, only ids are passed in, and they are wrapped in TableKey and
            ' ColumnKey.
            Dim e As New ColumnViewRemovedEventArgs(New TableKey(tableId), New ColumnKey(columnId), criteriaChanged)
            If IsSuspendedEvents Then
                Me._modelViewChangeEvents.Add(e)
                Exit Sub
            Else
                RaiseEvent ColumnViewRemoved(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other Raise methods, this one does not check suspension itself; it hands the
        ''' classification and column to the column's table.
        ''' </summary>
        Friend Sub RaiseColumnClassificationAdded(c As ClassificationBase, col As ColumnView)
            ' The classification is registered with the column through its table's column
            ' classifications, which notify the model view.
            col.Table.ColumnClassifications.Add(c, col)

        End Sub

#End Region
    End Class
End Namespace
