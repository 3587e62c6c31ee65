' Shows configured info content in an embedded web browser, using settings taken from the parent
' palette's configuration. SetupControl reads Mode, Source, Background and Zoom to load either a
' local file under the application directory or a web address. SuspendControl stops the browser
' and saves its address. ResumeControl restores that address, reapplies the palette configuration
' and calls SetupControl again. DisposeControl clears the palette reference, so calling
' ResumeControl afterwards would fail.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Players


Public Class controlInfo
    Private WithEvents _modelPlayer As SingleModelPlayer

    Private parentPalette As PaletteInfo

    Private configInfos As ModuleConfiguration

    Private initialUrl As Uri

    Public Sub New(ByVal modelPlayer As SingleModelPlayer, ByVal parent As PaletteInfo)
        InitializeComponent()

        _modelPlayer = modelPlayer
        parentPalette = parent

        'Configuration aus dem Config-Files auslesen
        configInfos = New ModuleConfiguration()
        configInfos.Override(parentPalette.Configuration)

    End Sub


    Friend Sub SetupControl()
        Dim mode As String

        ' An empty style means no subfolder. With Background "Dark" and Source "info.htm", the
        ' file is loaded from a Dark folder under the application directory. Without Background,
        ' it is loaded from that directory itself.
        Dim style As String = String.Empty
        If configInfos.Contains("Background") Then
            style = configInfos("Background").Value
        End If

        If configInfos.Contains("Mode") Then
            mode = configInfos("Mode").Value

            Select Case mode
                Case "File"
                    If configInfos.Contains("Source") Then
                        Dim source As String = configInfos("Source").Value

                        ' If the address cannot be built, a warning is shown instead of stopping
                        ' setup, and the Zoom block still runs.
                        Try
                            If String.IsNullOrEmpty(style) Then
                                _wbInfo.Url = New System.Uri("file:///" & My.Application.Info.DirectoryPath.Replace("\", "/") & "/" & source)
                            Else
                                _wbInfo.Url = New System.Uri("file:///" & My.Application.Info.DirectoryPath.Replace("\", "/") & "/" & style & "/" & source)
                            End If
                        Catch ex As Exception
                            Application.ReportWarning("Die Quelle der Info ist ungültig !")
                        End Try
                    End If

                    ' Only the presence of the Zoom key matters; its value is never read.
                    If configInfos.Contains("Zoom") Then

                        Me._wbInfo.AllowNavigation = False
                        Me._wbInfo.AllowWebBrowserDrop = False
                        Me._wbInfo.ScriptErrorsSuppressed = True
                        Me._wbInfo.WebBrowserShortcutsEnabled = False

                    End If

                Case "Web"
                    If configInfos.Contains("Source") Then
                        ' In Web mode the raw Source string is passed to the browser, and
                        ' Background is ignored.
                        _wbInfo.Navigate(configInfos("Source").Value)

                        If configInfos.Contains("Zoom") Then

                            Me._wbInfo.AllowNavigation = False
                            Me._wbInfo.AllowWebBrowserDrop = False
                            Me._wbInfo.ScriptErrorsSuppressed = True
                            Me._wbInfo.WebBrowserShortcutsEnabled = False


                        End If
                    End If

                Case "Query"

                Case "Datei"

            End Select
        End If

    End Sub

    Friend Sub PauseControl()

        _wbInfo.Stop()

    End Sub

    Friend Sub DisposeControl()

        Me._wbInfo.Stop()

        _modelPlayer = Nothing

        parentPalette = Nothing

    End Sub

    Friend Sub SuspendControl()

        _wbInfo.Stop()
        ' The address is saved before it is cleared so that ResumeControl can restore it.
        initialUrl = _wbInfo.Url
        _wbInfo.Url = Nothing

    End Sub

    Friend Sub ResumeControl()

        _wbInfo.Url = initialUrl

        configInfos.Override(parentPalette.Configuration)

        Call SetupControl()

    End Sub

End Class
