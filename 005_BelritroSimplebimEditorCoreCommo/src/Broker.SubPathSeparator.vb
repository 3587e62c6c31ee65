''' <summary>
''' The separator that Broker.ApplicationSettingsSubPath puts between the settings folder and a
''' sub path; ApplicationSettingsPath joins its folders with the same one.
''' </summary>
Partial Public Class Broker

    Public Shared Function SubPathSeparator() As String
        Return "\"
    End Function

End Class
