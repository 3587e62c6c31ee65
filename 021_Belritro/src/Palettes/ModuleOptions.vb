Imports Belritro.simplebim.Developer.Desktop

Namespace Palettes
''' <summary>
''' The control a palette module is shown in inside its dock pane (the broker adds it to the dock
''' manager's control panes and keeps it per module entry and binding): captioned and enabled as
''' created, it hosts the module's UserControl, loads the module and shows a wait cursor while
''' an asynchronous module loads. Written from its callers (PaletteInstanceBroker,
''' Util.Configured.Control, ModuleEntry, PaletteBinding); the first commit does not hold it.
''' </summary>
Friend Class ModuleOptions
    Inherits UserControl

    Private _paletteModule As IPaletteModule

    Friend Sub New(text As String, enabled As Boolean)
        Me.Text = text
        Me.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Hosts the module's control, filling this one.
    ''' </summary>
    Friend Sub Begin(paletteModule As IPaletteModule)
        _paletteModule = paletteModule
        Me.Controls.Clear()
        If paletteModule.UserControl IsNot Nothing Then
            paletteModule.UserControl.Dock = DockStyle.Fill
            Me.Controls.Add(paletteModule.UserControl)
        End If
    End Sub

    Friend Sub BeginAsync()
        Me.UseWaitCursor = True
    End Sub

    Friend Sub Load()
        _paletteModule.Load()
    End Sub

    Friend Sub Activate()
        Me.Visible = True
        Me.BringToFront()
    End Sub

    Friend Sub Complete()
        Me.UseWaitCursor = False
    End Sub

    Friend Sub Fail(message As String, exception As Exception)
        Me.UseWaitCursor = False
        Trace.TraceError(message & ": " & exception.Message)
    End Sub

End Class
End Namespace
