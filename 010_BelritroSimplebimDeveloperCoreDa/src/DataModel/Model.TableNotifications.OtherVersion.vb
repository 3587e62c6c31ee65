Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

    ''' <summary>
    ''' DataModel representation in the DataCube API
    ''' </summary>
    Partial Public NotInheritable Class Model
        Implements IDisposable, IWithAppearance3D, IComparable(Of Model)

        ''' <summary>
        ''' called when Table is added into the DataModel
        ''' </summary>
        ''' <param name="tbl">added Table</param>
        Friend Sub _OnTableAdded(ByVal tbl As Table)

            'ModelView processing
            For Each modelViewAux As ModelView In Views

                ' Views are told first, whether or not events are suspended. They apply their own
                ' suspension, set through SuspendEvents.
                modelViewAux._TableAdded(tbl)

            Next

            Dim ea As New TableAddedEventArgs(tbl)

            ' Internal subscribers are notified even while events are suspended. Only the public
            ' event is deferred or dropped.
            RaiseEvent InternalTableAdded(Me, ea)

            ' While suspended, the public event is either queued for ResumeEvents or lost,
            ' depending on collection.
            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.ModelChangeEvents.Add(ea)
                End If
                Exit Sub
            End If

            'raise event
            RaiseEvent TableAdded(Me, ea)

        End Sub

        ''' <summary>
        ''' called when Table is removed from 
        ''' </summary>
        ''' <param name="key">KEY of a removed Table</param>
        Friend Sub _OnTableRemoved(ByVal key As TableKey)

            'ModelView processing
            For Each modelViewAux As ModelView In Views

                modelViewAux._TableRemoved(key)

            Next

            'raise event
            Dim ea As New TableRemovedEventArgs(key)

            RaiseEvent InternalTableRemoved(Me, ea)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.ModelChangeEvents.Add(ea)
                End If
                Exit Sub
            End If

            RaiseEvent TableRemoved(Me, ea)

        End Sub

        ''' <summary>
        ''' called when an identity is added to a Table
        ''' </summary>
        ''' <param name="tbl">Table</param>
        ''' <param name="id">added identity</param>
        Friend Sub _OnTableIdentityAdded(ByVal tbl As Table, ByVal id As Identification.IdentityBase)

            'ModelView processing
            For Each modelViewAux As ModelView In Views

                modelViewAux._TableIdentityAdded(tbl, id)

            Next

            Dim ea As New TableIdentityAddedEventArgs(tbl, id)

            RaiseEvent InternalTableIdentityAdded(Me, ea)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.ModelChangeEvents.Add(ea)
                End If
                Exit Sub
            End If

            'raise event
            RaiseEvent TableIdentityAdded(Me, ea)

        End Sub

        ''' <summary>
        ''' called when an identity is removed from a Table
        ''' </summary>
        ''' <param name="tbl">Table</param>
        ''' <param name="idIndex">removed identity index</param>
        Friend Sub _OnTableIdentityRemoved(ByVal tbl As Table, ByVal idIndex As Integer)

            ' The identity is looked up by index before notification, so views and subscribers get
            ' the object rather than the index. idIndex must be a position in Indices.Identities.
            Dim id As Identification.IdentityBase = Me.Indices.Identities(idIndex)

            'ModelView processing
            For Each modelViewAux As ModelView In Views

                modelViewAux._TableIdentityRemoved(tbl, id)

            Next

            Dim ea As New TableIdentityRemovedEventArgs(tbl, id)

            RaiseEvent InternalTableIdentityRemoved(Me, ea)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.ModelChangeEvents.Add(ea)
                End If
                Exit Sub
            End If

            'raise event
            RaiseEvent TableIdentityRemoved(Me, ea)

        End Sub

        ''' <summary>
        ''' called when a classification is added to a Table
        ''' </summary>
        ''' <param name="tbl">Table</param>
        ''' <param name="clsf">added classification</param>
        Friend Sub _OnTableClassificationAdded(ByVal tbl As Table, ByVal clsf As Identification.ClassificationBase)

            'ModelView processing
            For Each modelViewAux As ModelView In Views

                modelViewAux._TableClassificationAdded(tbl, clsf)

            Next

            Dim ea As New TableClassificationAddedEventArgs(tbl, clsf)

            RaiseEvent InternalTableClassificationAdded(Me, ea)

            If _eventsSuspended Then
                If _collectingEvents Then
                    _collectedEvents.ModelChangeEvents.Add(ea)
                End If
                Exit Sub
            End If

            'raise event
            RaiseEvent TableClassificationAdded(Me, ea)

        End Sub

End Class

End Namespace
