' Lets a ModelView's events be suspended and resumed so that only the caller who actually
' suspended them resumes them; _suspended links the two calls, so resuming must follow suspending.
Namespace DataModelView
Public Class ModelViewEventSuspender

    Private _modelview As ModelView

    ''' <summary>
    ''' Nothing until a suspend call or after a resume; True if this instance suspended the events,
    ''' False if they were already suspended.
    ''' </summary>
    Private _suspended As Boolean?
    Public Sub New(mv As ModelView)
#If DEBUG Then
        ' Start system recording
        Simplebim.Developer.Application._Developer_.RecordApplicationEventStart(Nothing)
#End If

        _modelview = mv

#If DEBUG Then
        Simplebim.Developer.Application._Developer_.RecordApplicationEventFinish()
#End If
    End Sub

    Public Function SuspendEventsIfNeeded(collectEvents As Boolean) As Boolean

        If _modelview.IsSuspendedEvents = False Then
            _suspended = True
            _modelview.SuspendEvents(collectEvents)
        Else
            _suspended = False
        End If

        ' True means events were already suspended elsewhere; False means this call suspended
        ' them.
        Return Not _suspended
    End Function

    Public Function ResumeEventsIfNeeded() As Boolean

        If _suspended IsNot Nothing Then
            If _suspended Then
                _modelview.ResumeEvents(False)
            Else
                ' Someone else suspended the events, so they stay suspended and the False state is
                ' kept.
                Return False
            End If
            _suspended = Nothing
        Else
            Return False
        End If

        Return True
    End Function
End Class
End Namespace
