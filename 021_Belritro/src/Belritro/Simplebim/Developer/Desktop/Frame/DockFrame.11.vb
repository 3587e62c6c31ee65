Imports Belritro.Simplebim.Developer.Core.Authorization
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Core

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class DockFrame
        Inherits Form

        Private Vu2FZIStxY As ApplicationFrame
        Private yA1FT2qmib As FrameConfiguration
        Private dlTFCo709f As BuiltInFunctions
        Private hLDFrx3seY As FrameStateTracker

        Friend Sub SetWindowTitleText(value As String)
            ' The panel never receives Nothing.
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.innerStatusBar.Panels("Application").Text = value
        End Sub

        Friend Sub SetFrameTitle()
            ' CubeName takes precedence over the model name. When both are empty, the title shows
            ' the application title alone.
            If String.IsNullOrEmpty(CubeName) Then
                If String.IsNullOrEmpty(GetModelName()) Then
                    SetFrameTitle(String.Empty)
                Else
                    SetFrameTitle(GetModelName())
                End If
            Else
                SetFrameTitle(CubeName)
            End If
        End Sub

        Public Sub SetFrameTitle(modelName As String)
            Dim caption As String
            Dim title As String = GetApplicationTitle()
            ' The location goes before the edition suffix, giving e.g. "App - (Location: X)
            ' (Edition)".
            If Me.yA1FT2qmib.ShowLocation Then
                title &= String.Format(" - (Location: {0})", GetInstallLocation())
            End If
            Select Case GetApplicationStateService().CurrentLicenseType
                Case LicenseType.EDUCATION
                    title &= String.Format(" ({0})", GetEducationLicenseText())
                ' Demo and trial licences, and any type not listed, add no edition suffix.
                Case LicenseType.DEMO, LicenseType.TRIAL
                Case LicenseType.STUDENT
                    title &= String.Format(" ({0})", GetStudentLicenseText())
                Case LicenseType.PROFESSIONAL
                    title &= String.Format(" ({0})", GetProfessionalLicenseText())
            End Select
            If String.IsNullOrEmpty(modelName) Then
                caption = title
            Else
                ' The loop ends after one pass because the replacement text never contains the
                ' searched text. Any other model name is passed through unchanged.
                While modelName.Contains("9534")
                    modelName = modelName.Replace("9534", "Untitled")
                End While
                ' A model "House" with title "App" gives "House - App".
                caption = String.Format("{0} - {1}", GetDisplayName(modelName), title)
            End If
            Me.Text = caption
            ' Window and state manager receive the same caption.
            Me.CubeStateManager.SetTitle(caption)
        End Sub

        Public Sub Dispose()
            ' Repeated calls return here, so helpers are disposed only once.
            If Me.IsDisposed Then
                Return
            End If
            Me.Vu2FZIStxY = Nothing
            Me.ViewManager = Nothing
            Me.ToolManager = Nothing
            Me.GbMFNHN0WW = Nothing
            If Me.SessionManager IsNot Nothing Then
                Me.SessionManager.Dispose()
                Me.SessionManager = Nothing
            End If
            If Me.CubeStateManager IsNot Nothing Then
                Me.CubeStateManager.Dispose()
                Me.CubeStateManager = Nothing
            End If
            Me.yA1FT2qmib = Nothing
            Me.ProjectManager = Nothing
            Me.hLDFrx3seY = Nothing
            If Me.dlTFCo709f IsNot Nothing Then
                Me.dlTFCo709f.Dispose()
                Me.dlTFCo709f = Nothing
            End If
            Me.ReleaseComponents()
        End Sub
    End Class
End Namespace
