''' <summary>Report group is used to write a block of progress related text into the log file. The block is ended when End method is called.
''' </summary>
Public Class ReportGroup
    Private _currentLevel As Integer

    ''' <summary>Creates a new instance of a report group.</summary>
    ''' <param name="name">Specifies the name of the group</param>
    Public Sub New(name As String)
        ' The level is captured before the group starts, so End unwinds back to it, closing
        ' any nested groups left open.
        _currentLevel = Application.ReportLevel
        Application.StartReportGroup(name)
    End Sub

    ''' <summary>Ends the report group.</summary>
    Public Sub [End]()
        ' -1 marks the group as ended, so repeated calls do nothing.
        If _currentLevel = -1 Then
            Return
        End If

        ' Already unwound elsewhere; nothing left to close.
        If Application.ReportLevel <= _currentLevel Then
            _currentLevel = -1
            Return
        End If

        While Application.ReportLevel <> _currentLevel
            Application.EndReportGroup()
        End While

        _currentLevel = -1
    End Sub
End Class
