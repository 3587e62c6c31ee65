' Keeps the model's event-suspension state and raises its table change notifications. Each Raise
' method follows the same steps: it notifies every ModelView in _modelViews, invokes the matching
' internal handler, and then either raises the public event or, while suspended, stores the
' arguments in _collectedEvents when collecting is on. SuspendEvents sets the suspension flags and
' passes the same collect mode to every view, so the model and its views are suspended together.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable

#Region "Private Fields"

        ' ReSharper disable InconsistentNaming

        '===================================================================
        ' Data collections
        '===================================================================


        ''' <summary>
        ''' TRUE if events are suspended
        ''' </summary>
        Private _eventsSuspended As Boolean

        ''' <summary>
        ''' TRUE if events are collected but not occured
        ''' </summary>
        Private _collectingEvents As Boolean

        ''' <summary>
        ''' Details of events during suspend
        ''' </summary>
        Private _collectedEvents As ModelChangeEventArgs

        ''' <summary>
        ''' Internal handlers are invoked whether or not events are suspended, so their subscribers
        ''' see every change even while public events are held back; a field is Nothing when nothing
        ''' is attached.
        ''' </summary>
        Private _tableAddedInternalHandler As TableAddedInternalEventHandler
        Private _tableRemovedInternalHandler As TableRemovedInternalEventHandler
        Private _tableIdentityAddedInternalHandler As TableIdentityAddedInternalEventHandler
        Private _tableIdentityRemovedInternalHandler As TableIdentityRemovedInternalEventHandler
        Private _tableClassificationAddedInternalHandler As TableClassificationAddedInternalEventHandler

#End Region

#Region "Events"

#Region " (3.0 - 3.0) Actor events "

        Public Event Actor2DGeometryChanged As Actor2DGeometryChangedEventHandler

        Public Event Actor2DTransformationChanged As Actor2DTransformationChangedEventHandler

#End Region

        ' ReSharper restore InconsistentNaming

#End Region

#Region " Supress, resume events during heavy edit operations "
        ''' <summary>
        ''' To save performance events and updates can be suspended during edit. 
        ''' </summary>
        ''' <param name="collectEvents">
        ''' When true events occured during suspend state will be kept, 
        ''' and will be invoked after the resume.
        ''' </param>
        Public Sub SuspendEvents(ByVal collectEvents As Boolean)
            ' A disposed model throws here before any flag or view is touched.
            Me.ThrowIfDisposed()

            ' The model flag is set before the views are suspended, and each view receives the
            ' same collectEvents value.
            _eventsSuspended = True

            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                mvct.SuspendEvents(collectEvents)
            Next

            ' Calling with True always replaces the collection with a new empty
            ' ModelChangeEventArgs, so arguments gathered under an earlier collecting suspend are
            ' no longer held by this field. Calling with False turns collecting off, and events
            ' raised while suspended are dropped, but the old collection reference is left in
            ' place.
            If collectEvents Then
                ' Events are collected
                _collectingEvents = True
                _collectedEvents = New ModelChangeEventArgs
            Else
                _collectingEvents = False
            End If
        End Sub


        ''' <summary>
        ''' Returns True once SuspendEvents has run, and throws after disposal like the other
        ''' members.
        ''' </summary>
        Public ReadOnly Property IsSuspendedEvents As Boolean
            Get
                Me.ThrowIfDisposed()
                Return _eventsSuspended
            End Get
        End Property

        ''' <summary>
        ''' True only when the latest SuspendEvents call passed True.
        ''' </summary>
        Public ReadOnly Property IsCollectingEvents As Boolean
            Get
                Me.ThrowIfDisposed()
                Return _collectingEvents
            End Get
        End Property
#End Region

#Region " (0.1 - 0.1) TableAdded event sender function "
        ''' <summary>
        ''' Views are updated before any event work and regardless of suspension, so view state
        ''' stays current even when TableAdded is not raised.
        ''' </summary>
        Friend Sub RaiseTableAdded(ByVal table As Table)
            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                mvct.HandleTableAdded(table)
            Next

            Dim e As New TableAddedEventArgs(table)

            ' The handler is copied to a local before the Nothing check so that the value tested
            ' is the value invoked.
            Dim handler As TableAddedInternalEventHandler = _tableAddedInternalHandler
            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If

            ' With SuspendEvents(True), e is appended and TableAdded is not raised. With
            ' SuspendEvents(False), e is discarded. When events are not suspended, TableAdded is
            ' raised at once.
            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(e)
                End If
            Else
                ' Raising event
                RaiseEvent TableAdded(Me, e)
            End If
        End Sub
#End Region

#Region " (0.1 - 0.1) TableRemoved event sender function "
        ''' <summary>
        ''' Views and arguments receive only the TableKey, because the table itself is not passed to
        ''' this method.
        ''' </summary>
        Friend Sub RaiseTableRemoved(ByVal key As TableKey)
            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                mvct.HandleTableKeyRemoved(key)
            Next

            Dim e As New TableRemovedEventArgs(key)

            Dim handler As TableRemovedInternalEventHandler = _tableRemovedInternalHandler
            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If

            ' Uses the same three-way choice as RaiseTableAdded: collect, drop, or raise.
            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(e)
                End If
            Else
                RaiseEvent TableRemoved(Me, e)
            End If
        End Sub
#End Region

#Region " (1.1 - 1.1) TableIdentityAdded event sender function "
        ''' <summary>
        ''' A new identity reaches the views as a table type change, with the identity as the new
        ''' type.
        ''' </summary>
        Friend Sub RaiseTableIdentityAdded(ByVal table As Table, ByVal identity As IdentityBase)
            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                mvct.HandleTableTypeChanged(table, identity)
            Next

            Dim e As New TableIdentityAddedEventArgs(table, identity)

            Dim handler As TableIdentityAddedInternalEventHandler = _tableIdentityAddedInternalHandler
            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If

            ' Collected identity-added arguments go into the same collection as the table events,
            ' in call order.
            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(e)
                End If
            Else
                RaiseEvent TableIdentityAdded(Me, e)
            End If
        End Sub
#End Region

#Region " (1.1 - 1.1) TableIdentityRemoved event sender function "
        ''' <summary>
        ''' The identity object is looked up from Cube.Identities by its id before the views are
        ''' notified, so the event arguments carry the full identity even though only its id was
        ''' passed in.
        ''' </summary>
        Friend Sub RaiseTableIdentityRemoved(ByVal table As Table, ByVal identityId As Integer)
            Dim identity As IdentityBase = Cube.Identities(identityId)

            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                ' Views get Nothing as the table's new type, while the event arguments still carry
                ' the removed identity.
                mvct.HandleTableTypeChanged(table, Nothing)
            Next

            Dim e As New TableIdentityRemovedEventArgs(table, identity)

            Dim handler As TableIdentityRemovedInternalEventHandler = _tableIdentityRemovedInternalHandler
            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(e)
                End If
            Else
                RaiseEvent TableIdentityRemoved(Me, e)
            End If
        End Sub
#End Region

#Region " (1.1 - 1.1) TableClassificationAdded event sender function "
        ''' <summary>
        ''' A classification change goes to the views through HandleTableClassificationChanged,
        ''' using the same order of steps as the identity notifications.
        ''' </summary>
        Friend Sub RaiseTableClassificationAdded(ByVal table As Table, ByVal classification As ClassificationBase)
            For i As Integer = 0 To _modelViews.Count - 1
                Dim mvct As ModelView = _modelViews(i)
                mvct.HandleTableClassificationChanged(table, classification)
            Next

            Dim e As New TableClassificationAddedEventArgs(table, classification)

            Dim handler As TableClassificationAddedInternalEventHandler = _tableClassificationAddedInternalHandler
            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If

            ' Same suspension rule as the other Raise methods: collect if collecting, drop if only
            ' suspended, otherwise raise TableClassificationAdded.
            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(e)
                End If
            Else
                RaiseEvent TableClassificationAdded(Me, e)
            End If
        End Sub
#End Region

    End Class

End Namespace
