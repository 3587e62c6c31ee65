''' <summary>
''' Form that shows the given events in a controlEventLogViewer filling its client area, using the
''' passed icon; content is filled only after the control is added.
''' </summary>
Public Class frmEventLogViewer

    Public Sub New(ByVal events As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs), ByVal count As Integer, ByVal icon As Icon)
        MyBase.New()
        InitializeComponent()
        _control = New controlEventLogViewer
        SuspendLayout()
        Me.Icon = icon
        _control.Dock = DockStyle.Fill
        _control.Name = "_control"
        _control.TabIndex = 0
        Controls.Add(_control)
        ResumeLayout(False)
        _control.FillContent(events, count)
    End Sub

End Class
