' Ends event suspension on the model: if changes were collected meanwhile, the whole batch is
' forwarded to each view and then raised once as ModelChanged. After that, every view's own events
' are resumed.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

    ''' <summary>
    ''' DataModel representation in the DataCube API
    ''' </summary>
    Partial Public NotInheritable Class Model
        Implements IDisposable, IWithAppearance3D, IComparable(Of Model)


#Region "Events Control"


        ''' <summary>
        ''' Resumes DataModel events.
        ''' </summary>
        Public Sub ResumeEvents()

            'end of event collection
            If _collectingEvents Then

                If _collectedEvents.ModelChangeEvents.Count > 0 Then

                    'ModelView processing
                    For Each modelViewAux As ModelView In Views

                        ' Views receive the collected batch before the model raises its own
                        ' ModelChanged.
                        modelViewAux.forwardModelChangeEvent(_collectedEvents)

                    Next

                End If

                ' The suspended flag is cleared before raising, so handlers run with events no
                ' longer suspended.
                _eventsSuspended = False

                If _collectedEvents.ModelChangeEvents.Count > 0 Then
                    RaiseEvent ModelChanged(Me, _collectedEvents)
                End If

                ' Collection stops and the batch is dropped after it has been raised.
                _collectingEvents = False
                _collectedEvents = Nothing

            Else
                _eventsSuspended = False
            End If

            'ModelView event control
            For Each modelViewAux As ModelView In Views

                ' Views are resumed in both branches, after any batched ModelChanged.
                modelViewAux.ResumeEvents(False)

            Next

        End Sub

#End Region







    End Class

End Namespace
