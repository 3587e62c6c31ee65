' Composes the main window caption and the status bar's application text. The parameterless
' SetFrameTitle picks the name to show and hands it to the overload. The overload builds a title
' from the application name, an optional location suffix and a license label, then prefixes the
' model name when one is given. SetWindowTitleText writes only the status bar panel, not the
' caption.
Imports Belritro.Simplebim.Developer.Core.Authorization
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Core

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class DockFrame
        Inherits Form


        Friend Sub SetWindowTitleText(value As String)
            ' Nothing is turned into an empty string, so the panel text is never set to Nothing.
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.innerStatusBar.Panels("Application").Text = value
        End Sub

        Friend Sub SetFrameTitle()
            ' A non-empty cube name wins over the active model name. When both are empty, the
            ' caption is just the title.
            If String.IsNullOrEmpty(CubeName) Then
                If String.IsNullOrEmpty(Me.ActiveModelName) Then
                    SetFrameTitle(String.Empty)
                Else
                    SetFrameTitle(Me.ActiveModelName)
                End If
            Else
                SetFrameTitle(CubeName)
            End If
        End Sub

        Public Sub SetFrameTitle(modelName As String)
            Dim caption As String
            Dim title As String = Belritro.Simplebim.Developer.Core.Application.Name
            If Not String.IsNullOrEmpty(Me.Configuration.ApplicationEnvironmentInfo) Then
                title &= String.Format(" - (Location: {0})", Me.Configuration.ApplicationEnvironmentInfo)
            End If
            Select Case ApplicationLicense.LicenseType
                Case LicenseType.Academic
                    title &= String.Format(" ({0})", My.Resources.AcademicLicense)
                ' Evaluation, PreRelease and any unlisted license type add no label.
                Case LicenseType.Evaluation, LicenseType.PreRelease
                Case LicenseType.NonCommercial
                    title &= String.Format(" ({0})", My.Resources.NonCommercialLicense)
                Case LicenseType.Commercial
                    title &= String.Format(" ({0})", My.Resources.CommercialLicense)
            End Select
            If String.IsNullOrEmpty(modelName) Then
                caption = title
            Else
                ' Each "9534" becomes "Untitled", so "9534.ifc" shows as "Untitled.ifc".
                While modelName.Contains("9534")
                    modelName = modelName.Replace("9534", "Untitled")
                End While
                ' The model name comes first, then " - ", then the composed title.
                caption = String.Format("{0} - {1}", modelName, title)
            End If
            Me.Text = caption
        End Sub

    End Class
End Namespace
