' Shows Infragistics message boxes for information, warnings, errors and questions, all in the
' Vista style with sounds turned off. Each kind has a short overload that takes its caption from
' Core.Application.Name and forwards to a full overload. Every full overload builds a new
' UltraMessageBoxInfo and UltraMessageBoxManager per call, so calls share no state. The error
' variant can append an exception's message and stack lines to the text. The question variants
' return the DialogResult the manager reports; the others discard it.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraMessageBox

Public NotInheritable Class Messages

    ''' <summary>
    ''' The private constructor blocks instantiation, since the class only holds shared methods.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub ShowInfo(header As String, text As String, owner As Form)
        ' The caption defaults to the application's name, so callers only pass a header, a body
        ' and an optional owner.
        ShowInfo(header, text, Core.Application.Name, owner)
    End Sub

    Public Shared Sub ShowInfo(header As String, text As String, caption As String, owner As Form)
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.OK
        info.Icon = MessageBoxIcon.Information
        info.Caption = caption
        info.Header = header
        info.Text = text
        ' The owner is assigned only when a form is given; with Nothing the info's own default
        ' owner is left untouched.
        If owner IsNot Nothing Then info.Owner = owner
        ' Sounds are disabled on the manager rather than the info, so each call must set this on
        ' its own new manager.
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        manager.ShowMessageBox(info)
    End Sub

    Public Shared Sub ShowWarning(header As String, text As String, owner As Form)
        ShowWarning(header, text, Core.Application.Name, owner)
    End Sub

    Public Shared Sub ShowWarning(header As String, text As String, caption As String, owner As Form)
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.OK
        info.Icon = MessageBoxIcon.Warning
        info.Caption = caption
        info.Header = header
        info.Text = text
        If owner IsNot Nothing Then info.Owner = owner
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        manager.ShowMessageBox(info)
    End Sub

    Public Shared Sub ShowError(header As String, text As String, owner As Form)
        ShowError(header, text, Core.Application.Name, owner)
    End Sub

    Public Shared Sub ShowError(header As String, text As String, caption As String, owner As Form)
        ' Passing Nothing as the exception shows the text unchanged, with no message or stack
        ' lines added.
        ShowError(header, text, caption, Nothing, owner)
    End Sub

    Public Shared Sub ShowError(header As String, text As String, caption As String, ex As Exception, owner As Form)
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.OK
        info.Icon = MessageBoxIcon.Error
        info.Caption = caption
        info.Header = header
        info.Text = text

        ' Without an exception this block is skipped and the box shows only the given text.
        If ex IsNot Nothing Then
            'Exception Message
            If Not String.IsNullOrEmpty(text) Then info.Text = $"{info.Text}{Environment.NewLine}"
            info.Text = $"{info.Text}{ex.Message}"

            'StackTrace
            Dim stackStrings = Core.Application.GetStackTrace(ex, False)
            ' Each string returned by Core.Application.GetStackTrace goes on its own new line
            ' below the exception message, in the order returned.
            For Each stackString In stackStrings
                info.Text = $"{info.Text}{Environment.NewLine}"
                info.Text = $"{info.Text}{stackString}"
            Next
        End If
        ' The owner is set after the text is built, matching the other overloads.
        If owner IsNot Nothing Then info.Owner = owner
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        manager.ShowMessageBox(info)
    End Sub

    Public Shared Function ShowYesNoQuestion(header As String, text As String, owner As Form) As DialogResult
        Return ShowYesNoQuestion(header, text, Core.Application.Name, owner)
    End Function

    Public Shared Function ShowYesNoQuestion(header As String, text As String, caption As String, owner As Form) As DialogResult
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.YesNo
        info.Icon = MessageBoxIcon.Question
        info.Caption = caption
        info.Header = header
        info.Text = text
        If owner IsNot Nothing Then info.Owner = owner
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        ' The manager's result is passed back so the caller can tell whether Yes or No closed the
        ' box.
        Return manager.ShowMessageBox(info)
    End Function

    Public Shared Function ShowYesNoCancelQuestion(header As String, text As String, owner As Form) As DialogResult
        Return ShowYesNoCancelQuestion(header, text, Core.Application.Name, owner)
    End Function

    ''' <summary>
    ''' Works like the yes/no question but adds Cancel as a third possible result.
    ''' </summary>
    Public Shared Function ShowYesNoCancelQuestion(header As String, text As String, caption As String, owner As Form) As DialogResult
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.YesNoCancel
        info.Icon = MessageBoxIcon.Question
        info.Caption = caption
        info.Header = header
        info.Text = text
        If owner IsNot Nothing Then info.Owner = owner
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        Return manager.ShowMessageBox(info)
    End Function

    Public Shared Function ShowOkCancelQuestion(header As String, text As String, owner As Form) As DialogResult
        Return ShowOkCancelQuestion(header, text, Core.Application.Name, owner)
    End Function

    ''' <summary>
    ''' Works like the other questions but offers OK and Cancel, and returns the manager's result
    ''' for the caller to check.
    ''' </summary>
    Public Shared Function ShowOkCancelQuestion(header As String, text As String, caption As String, owner As Form) As DialogResult
        Dim info = New UltraMessageBoxInfo()
        Dim manager = New UltraMessageBoxManager()
        info.Style = MessageBoxStyle.Vista
        info.Buttons = MessageBoxButtons.OKCancel
        info.Icon = MessageBoxIcon.Question
        info.Caption = caption
        info.Header = header
        info.Text = text
        If owner IsNot Nothing Then info.Owner = owner
        manager.EnableSounds = Infragistics.Win.DefaultableBoolean.False

        Return manager.ShowMessageBox(info)
    End Function

End Class
