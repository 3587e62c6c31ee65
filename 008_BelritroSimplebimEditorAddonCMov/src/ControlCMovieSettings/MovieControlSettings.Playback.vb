' Missing from the first commit: the settings members ControlCMovie calls under other names than
' MovieControlSettings.vb gives them. Each hands on to the setting it reads or writes:
'   render time (seconds)  uneRenderTime   GetStartFrame / SetStartFrame
'   frame rate             uneFrameRate    GetEndFrame / SetEndFrame
'   highlight colour       ucpHighlight    GetColor / SetColor
'   hide other objects     uceHideObjects  IsPinned / SetPinned
'   task date property     Task menu       GetTags / SetTags, AddTag
'   swimlane date property Swimlane menu   GetLinks / SetLinks, AddLink

Namespace ControlCMovieSettings
Partial Friend Class MovieControlSettings

    ''' <summary>
    ''' Frames per second of a played or rendered movie. With none saved, the rate the control
    ''' shows then (ControlCMovie.ApplyPalette).
    ''' </summary>
    Friend ReadOnly Property FramesPerSecond As Integer?
        Get
            Return If(GetEndFrame(), 25)
        End Get
    End Property

    ''' <summary>
    ''' Length of a played or rendered movie in seconds. With none saved, the render time the
    ''' control shows then (ControlCMovie.ApplyPalette).
    ''' </summary>
    Friend ReadOnly Property Duration As Integer?
        Get
            Return If(GetStartFrame(), 10)
        End Get
    End Property

    ''' <summary>
    ''' Tasks may be dropped on and edited in the timeline unless the palette is locked.
    ''' </summary>
    Friend Function AllowEditing() As Boolean
        Return Not IsLocked()
    End Function

    Friend Sub SetTaskDateProperties(value As List(Of String))
        SetTags(value)
    End Sub

    Friend Sub SetSwimlaneDateProperties(value As List(Of String))
        SetLinks(value)
    End Sub

    Friend Sub AddSwimlaneDateProperty(value As String)
        AddLink(value)
    End Sub

    ''' <summary>
    ''' Clicking tasks or swimlanes selects their rows in the model.
    ''' </summary>
    Friend Function SelectsRowsOnClick() As Boolean
        Return IsHighlighted()
    End Function

    Friend Sub SetHighlightColor(value As Color?)
        SetColor(value)
    End Sub

    Friend Sub SetHideOtherObjects(value As Boolean)
        SetPinned(value)
    End Sub

    Friend Sub SetDuration(value As Integer?)
        SetStartFrame(value)
    End Sub

    Friend Sub SetFramesPerSecond(value As Integer?)
        SetEndFrame(value)
    End Sub

    ''' <summary>
    ''' The timeline slider follows the visible range while it is shown.
    ''' </summary>
    Friend Function IsTimelineSliderShown() As Boolean
        Return GetPanelVisible()
    End Function

End Class
End Namespace
