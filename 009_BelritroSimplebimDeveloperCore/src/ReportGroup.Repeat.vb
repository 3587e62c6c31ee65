''' <summary>
''' Records the report level, then opens a group; End closes groups until that level returns, and
''' later End calls do nothing.
''' </summary>
Public Class ReportGroup
    Private _level As Integer

    Public Sub New(ByVal name As String)
        _level = Application.ReportLevel

        Application.StartReportGroup(name)
    End Sub

    Public Sub [End]()
        If (_level = -1) Then Return

        If (Application.ReportLevel > _level) Then
            While (Application.ReportLevel <> _level)
                Application.EndReportGroup()
            End While
        End If

        _level = -1
    End Sub
End Class
