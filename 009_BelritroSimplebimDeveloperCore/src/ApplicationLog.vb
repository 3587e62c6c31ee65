''' <summary>
''' Written for the build: the report log that Application.ReportToFile opens. Created is raised
''' once the log file is open; the progress manager then logs its steps into it.
''' </summary>
Public NotInheritable Class ApplicationLog

    Public Event Created As EventHandler

    Friend Sub OnCreated()
        RaiseEvent Created(Me, EventArgs.Empty)
    End Sub

End Class
