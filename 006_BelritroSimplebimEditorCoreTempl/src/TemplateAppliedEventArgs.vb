' Event arguments for an applied template. They carry the template's name and its list of event
' log items, both set once by the constructor and only read afterwards.
Imports Belritro.Simplebim.Developer.Core

Public Class TemplateAppliedEventArgs

    Inherits EventArgs

    Private _name As String
    Private _events As List(Of EventLogItemEventArgs)

    Friend Sub New(name As String, events As List(Of EventLogItemEventArgs))
        MyBase.New()
        _name = name
        _events = events
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Returns the very list given to the constructor, not a copy, so changes made through it are
    ''' seen by every holder of that list.
    ''' </summary>
    Public ReadOnly Property Events As List(Of EventLogItemEventArgs)
        Get
            Return _events
        End Get
    End Property

End Class
