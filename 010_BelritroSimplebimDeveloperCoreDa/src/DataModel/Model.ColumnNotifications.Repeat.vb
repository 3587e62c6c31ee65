Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

    ''' <summary>
    ''' Model 
    ''' </summary>
    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IComparable(Of Model)




        ''' <summary>
        ''' Internal Table Classification Removed event
        ''' </summary>
        Friend Event _TableClassificationRemoved As TableClassificationRemovedInternalEventHandler

        ''' <summary>
        ''' Internal Column Added event
        ''' </summary>
        Friend Event _ColumnAdded As ColumnAddedInternalEventHandler

        ''' <summary>
        ''' Internal Column Removed event
        ''' </summary>
        Friend Event _ColumnRemoved As ColumnRemovedInternalEventHandler

        ''' <summary>
        ''' Internal Column Identity Added event
        ''' </summary>
        Friend Event _ColumnIdentityAdded As ColumnIdentityAddedInternalEventHandler

        ''' <summary>
        ''' Internal Column Identity Removed event
        ''' </summary>
        Friend Event _ColumnIdentityRemoved As ColumnIdentityRemovedInternalEventHandler

        ''' <summary>
        ''' Internal Column Classification Added event
        ''' </summary>
        Friend Event _ColumnClassificationAdded As ColumnClassificationAddedInternalEventHandler

        ''' <summary>
        ''' Internal Column Classification Removed event
        ''' </summary>
        Friend Event _ColumnClassificationRemoved As ColumnClassificationRemovedInternalEventHandler

#Region "Named Components"

        ''' <summary>
        ''' Removes a table classification from the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="table"></param>
        ''' <param name="index"></param>
        Friend Sub TableClassificationListRemoved(ByVal table As Table, ByVal index As Integer)

            ' The classification is resolved by index before any view changes, so every view and
            ' the event args get the same instance. The index must be valid for
            ' Me.Classifications.Items, and the item must be a ClassificationBase or CType throws
            ' before any view is touched.
            Dim classification As ClassificationBase = CType(Me.Classifications.Items(index), ClassificationBase)

            ' Views are updated before any event is raised, so a handler that reads a view already
            ' sees the removal.
            For Each mview As ModelView In Me.ModelViews
                mview._RemoveTableClassification(table, classification)
            Next

            Dim args As New TableClassificationRemovedEventArgs(table, classification)

            ' The internal event is raised unconditionally and before the public one, so internal
            ' code stays in step while public listeners are held back during busy work.
            RaiseEvent _TableClassificationRemoved(Me, args)

            ' Internal listeners have already been told by this point, even while busy. Only the
            ' public event depends on the busy state. While busy without recording, the public
            ' side of this change is dropped and cannot be replayed later.
            If _eventsSuspended Then
                If _collectingEvents Then
                    ' The same args instance is stored that internal listeners received. Recorded
                    ' changes keep their call order. _collectedEvents must be set whenever
                    ' the model is busy with recording on, because it is used here without a
                    ' check.
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent TableClassificationRemoved(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Adds a column to the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="column"></param>
        Friend Sub ColumnListAdded(ByVal column As ColumnBase)

            ' Every view gets the column before listeners are notified. An exception from one view
            ' leaves the later views unchanged and raises no event.
            For Each mview As ModelView In Me.ModelViews
                mview._AddColumn(column)
            Next

            Dim args As New ColumnAddedEventArgs(column)

            ' This is raised even while busy, with the same args that may be recorded or raised
            ' publicly.
            RaiseEvent _ColumnAdded(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnAdded(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Removes a column from the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="tableKey"></param>
        ''' <param name="columnKey"></param>
        Friend Sub ColumnListRemoved(ByVal tableKey As TableKey, ByVal columnKey As ColumnKey)

            ' Views are given only the table and column keys, so removal does not need a column
            ' object.
            For Each mview As ModelView In Me.ModelViews
                mview._RemoveColumn(tableKey, columnKey)
            Next

            Dim args As New ColumnRemovedEventArgs(tableKey, columnKey)

            ' Internal listeners always receive the removal. The public ColumnRemoved event is
            ' raised only when not busy.
            RaiseEvent _ColumnRemoved(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnRemoved(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Adds a column identity to the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="identity"></param>
        Friend Sub IdentityListColumnIdentityAdded(ByVal column As ColumnBase, ByVal identity As IdentityBase)

            ' Views take the identity before either event fires, in the same order as the other
            ' handlers here.
            For Each mview As ModelView In Me.ModelViews
                mview._AddIdentity(column, identity)
            Next

            Dim args As New ColumnIdentityAddedEventArgs(column, identity)

            RaiseEvent _ColumnIdentityAdded(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnIdentityAdded(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Removes a column identity from the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="identity"></param>
        Friend Sub IdentityListColumnIdentityRemoved(ByVal column As ColumnBase, ByVal identity As IdentityBase)

            ' Views drop the identity before listeners hear of it, so handlers see views without
            ' it.
            For Each mview As ModelView In Me.ModelViews
                mview._RemoveIdentity(column, identity)
            Next

            Dim args As New ColumnIdentityRemovedEventArgs(column, identity)

            RaiseEvent _ColumnIdentityRemoved(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnIdentityRemoved(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Adds a column classification to the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="classification"></param>
        Friend Sub ClassificationListColumnClassificationAdded(ByVal column As ColumnBase, ByVal classification As ClassificationBase)

            ' The classification reaches every view first. Listeners are notified only after all
            ' views accept it.
            For Each mview As ModelView In Me.ModelViews
                mview._AddClassification(column, classification)
            Next

            Dim args As New ColumnClassificationAddedEventArgs(column, classification)

            RaiseEvent _ColumnClassificationAdded(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnClassificationAdded(Me, args)
            End If

        End Sub

        ''' <summary>
        ''' Removes a column classification from the model views and notifies the listeners.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="classification"></param>
        Friend Sub ClassificationListColumnClassificationRemoved(ByVal column As ColumnBase, ByVal classification As ClassificationBase)

            ' Views drop the classification before the internal and public events are raised.
            For Each mview As ModelView In Me.ModelViews
                mview._RemoveClassification(column, classification)
            Next

            Dim args As New ColumnClassificationRemovedEventArgs(column, classification)

            RaiseEvent _ColumnClassificationRemoved(Me, args)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.Add(args)
                End If
            Else
                RaiseEvent ColumnClassificationRemoved(Me, args)
            End If

        End Sub

#End Region

    End Class

End Namespace
