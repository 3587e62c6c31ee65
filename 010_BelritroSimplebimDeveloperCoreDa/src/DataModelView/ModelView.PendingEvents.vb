' Routes model-view change notices either straight to subscribers or into one batch while events
' are suspended. SuspendEventsInternal marks the suspension and, when collecting, starts a fresh
' ModelViewChangeEventArgs batch. Each Raise method then does one of three things: it raises its
' own specific event, appends its args to the batch, or drops the notice when events are suspended
' without collecting. RaisePendingEvents ends the suspension and delivers the whole batch as a
' single ModelViewChanged event. Batching therefore needs SuspendEventsInternal(True) before the
' changes and RaisePendingEvents after them.
Namespace DataModelView

    Partial Public MustInherit Class ModelView

#Region "Private Fields"

        Private _eIsAlive As Boolean

        Private _suspendEvents As Boolean

        Private _configurationChanged As Boolean

        ''' <summary>
        ''' Non-null whenever _suspendedEventsCollected is True: both are set together on suspend and
        ''' cleared together when the collected notice is raised. The Raise* methods add to it only
        ''' under that flag.
        ''' </summary>
        Private _modelViewChangedEventHandlings As ModelViewChangeEventArgs

#End Region

#Region "Public Methods"


#End Region

#Region "Friend Methods"

        ''' <summary>
        ''' With collectEvents True, a new empty batch replaces any earlier one, so notices from a
        ''' previous suspend that was never ended with RaisePendingEvents are lost. With False,
        ''' notices raised during the suspension are discarded.
        ''' </summary>
        Friend Sub SuspendEventsInternal(ByVal collectEvents As Boolean)
            Me._eventsSuspended = True
            If collectEvents Then
                Me._modelViewChangeEvents = New ModelViewChangeEventArgs()
                Me._suspendedEventsCollected = True
            Else
                Me._suspendedEventsCollected = False
                Me._modelViewChangeEvents = Nothing
            End If
        End Sub

        ''' <summary>
        ''' When nothing was collected, only the suspension flag is cleared.
        ''' </summary>
        Friend Sub RaisePendingEvents()
            Me._eventsSuspended = False

            If Me._suspendedEventsCollected Then
                Me._suspendedEventsCollected = False
                ' An empty batch raises nothing; for example, suspending, changing nothing, and
                ' then calling this method produces no ModelViewChanged.
                If Me._modelViewChangeEvents.ModelViewChangeEvents.Count > 0 Then
                    RaiseEvent ModelViewChanged(Me, Me._modelViewChangeEvents)
                End If
                ' The batch is released after delivery, so the next collecting suspend starts from
                ' an empty one.
                Me._modelViewChangeEvents = Nothing
            End If
        End Sub





        ''' <summary>
        ''' When events are not suspended, TableViewRemoved is raised at once. When suspended with
        ''' collecting, the args go into the batch. When suspended without collecting, no args are
        ''' built and nothing is raised.
        ''' </summary>
        Friend Sub RaiseTableRemoved(ByVal tableIndex As Integer, ByVal includesCoreProperties As Boolean)
            Dim tableKey As Identification.TableKey
            Dim eventArgs As TableViewRemovedEventArgs = Nothing

            If Not Me.IsSuspendedEvents OrElse Me._suspendedEventsCollected Then
                tableKey = New Identification.TableKey(tableIndex)
                eventArgs = New TableViewRemovedEventArgs(tableKey, includesCoreProperties)

                If Me.IsSuspendedEvents Then
                    Call Me._modelViewChangeEvents.Add(eventArgs)
                Else
                    RaiseEvent TableViewRemoved(Me, eventArgs)
                End If
            End If

        End Sub




        ''' <summary>
        ''' Uses the same three-way choice as RaiseTableRemoved, adding a column key beside the
        ''' table key, both built from the raw indices.
        ''' </summary>
        Friend Sub RaiseColumnRemoved(ByVal tableIndex As Integer,
                                      ByVal columnIndex As Integer,
                                      ByVal includesCoreProperties As Boolean)
            Dim tableKey As Identification.TableKey
            Dim eventArgs As ColumnViewRemovedEventArgs

            If Not Me.IsSuspendedEvents OrElse Me._suspendedEventsCollected Then
                tableKey = New Identification.TableKey(tableIndex)
                eventArgs = New ColumnViewRemovedEventArgs(
                tableKey,
                New Identification.ColumnKey(columnIndex),
                includesCoreProperties)

                If Me.IsSuspendedEvents Then
                    Call Me._modelViewChangeEvents.Add(eventArgs)
                Else
                    RaiseEvent ColumnViewRemoved(Me, eventArgs)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Tests suspension first and collecting second, giving the same outcomes as the removal
        ''' methods; True in the args marks an addition.
        ''' </summary>
        Friend Sub RaiseColumnClassificationAdded(ByVal classification As Identification.ClassificationBase,
                                                  ByVal columns As ColumnViewCollection)
            If Not Me.IsSuspendedEvents Then
                RaiseEvent ColumnClassificationAdded(Me, New ColumnViewClassificationEventArgs(classification, columns, True))
            ElseIf Me._suspendedEventsCollected Then
                Call Me._modelViewChangeEvents.Add(New ColumnViewClassificationEventArgs(classification, columns, True))
            End If
        End Sub

        ''' <summary>
        ''' Wraps the single column in a new collection so single and bulk removals share one path
        ''' and produce args of the same shape.
        ''' </summary>
        Friend Sub RaiseColumnClassificationRemoved(ByVal classification As Identification.ClassificationBase,
                                                    ByVal column As ColumnView)
            Dim columns As ColumnViewCollection

            columns = New ColumnViewCollection()

            Call columns.Add(column)
            Call RaiseColumnClassificationRemoved(classification, columns)
        End Sub

        ''' <summary>
        ''' False in the args marks a removal, which tells these args apart from
        ''' ColumnClassificationAdded args of the same type when both sit in one batch.
        ''' </summary>
        Friend Sub RaiseColumnClassificationRemoved(ByVal classification As Identification.ClassificationBase,
                                                    ByVal columns As ColumnViewCollection)
            If Not Me.IsSuspendedEvents Then
                RaiseEvent ColumnClassificationRemoved(Me, New ColumnViewClassificationEventArgs(classification, columns, False))
            ElseIf Me._suspendedEventsCollected Then
                Call Me._modelViewChangeEvents.Add(New ColumnViewClassificationEventArgs(classification, columns, False))
            End If

        End Sub


#End Region

    End Class

End Namespace
