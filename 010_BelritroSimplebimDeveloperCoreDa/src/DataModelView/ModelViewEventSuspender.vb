Namespace DataModelView
''' <summary>
''' Holds a ModelView for which the event collection is suspended, until this object is disposed or call ResumeEventsIfNeeded has been called.
''' </summary>
Public Class ModelViewEventSuspender

    Dim _modelView As ModelView
    ''' <summary>
    ''' Creates instance, used internally only. Only one instance can be used per one ModelView
    ''' </summary>
    Public Sub New(mv As ModelView)
        MyBase.New()
        _modelView = mv
    End Sub

    ''' <summary>
    ''' Suspends event collection, remembers current state.
    ''' </summary>
    Public Function SuspendEventsIfNeeded(collectEvents As Boolean) As Boolean

        ' When the view is not yet suspended, this call suspends it, and otherwise it only records
        ' that the view was already suspended.
        If Not _modelView.IsSuspendedEvents Then
            _needResume = True
            _modelView.SuspendEvents(collectEvents)
        Else
            _needResume = False
        End If

        ' Both branches set _needResume, so Value always has a value here.
        Return _needResume.Value
    End Function

    Dim _needResume As Nullable(Of Boolean)

    ''' <summary>
    ''' Resumes the eventes if needed, returns the state, if the events have been resumed already.
    ''' </summary>
    Public Function ResumeEventsIfNeeded() As Boolean
        ' If this caller was the resuming function, pass information about configuration changes.

        If _needResume Is Nothing Then
            ' Before any SuspendEventsIfNeeded call, nothing is resumed.
            Return False
        Else
            If _needResume.Value Then
                _modelView.ResumeEvents(False)
                ' Clearing the state makes a repeated call return False.
                _needResume = Nothing
                Return True
            End If
        End If

        Return False

    End Function
End Class
End Namespace
