' Keeps one shared broker that remembers the latest list of event log items. It raises
' TemplateApplied each time a template's events are set through SetEvents.
Imports Belritro.Simplebim.Developer.Core

Public Class TemplateEventsBroker

    Private Shared _instance As TemplateEventsBroker
    Private _CurrentEvents As List(Of EventLogItemEventArgs)

    Public Event TemplateApplied(sender As Object, e As TemplateAppliedEventArgs)

    Public Shared Function Create() As TemplateEventsBroker
        ' The single instance is built lazily on the first call, and every later call returns that
        ' same object.
        If _instance Is Nothing Then
            _instance = New TemplateEventsBroker()
        End If
        Return _instance
    End Function

    Public Sub SetEvents(name As String, events As List(Of EventLogItemEventArgs))
        ' The list is stored before the event is raised, so handlers that read CurrentEvents
        ' already see the new list.
        _CurrentEvents = events
        RaiseEvent TemplateApplied(Me, New TemplateAppliedEventArgs(name, events))
    End Sub

    Public Shared ReadOnly Property CurrentEvents As List(Of EventLogItemEventArgs)
        Get
            ' Goes through Create, so reading it also builds the instance if none exists yet. It
            ' is Nothing until SetEvents has run.
            Return Create()._CurrentEvents
        End Get
    End Property

End Class
