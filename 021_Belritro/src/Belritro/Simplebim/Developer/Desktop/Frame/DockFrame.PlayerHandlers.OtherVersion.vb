' Shows the About dialog filled from the frame's configuration and the loader's license state,
' then acts on what the user chose in it: it stores the registered user, raises a borrow request,
' or raises a deactivation request and closes the frame once that succeeds. A change of the cube
' player's control type re-activates the player's control.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DN
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.StatusBar
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports System.Runtime.CompilerServices

' Members of DockFrame.PlayerHandlers that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

    ''' <summary>
    ''' Every dialog field is set before ShowDialog, because the modal dialog's results (registered
    ''' user, borrow and deactivate flags) are read only after it returns.
    ''' </summary>
    Private Sub ShowAbout()
        Dim Dialog As New AboutDialog(_moduleLoader, CType(Me._configuration.Extension, PlatformExtension))
        Dialog.Text = ""
        Dialog.ApplicationTitle = Me.Configuration.Text
        ' The dedicated about image wins; the configuration's general image is the fallback when
        ' none is set.
        If Me.Configuration.AboutImage Is Nothing Then
            Dialog.ApplicationImage = Me.Configuration.Image
        Else
            Dialog.ApplicationImage = Me.Configuration.AboutImage.Image
        End If
        Dialog.ApplicationSubtitle = Me.Configuration.Subtext
        Dialog.ApplicationVersion = Me.Configuration.Version
        Dialog.ApplicationEdition = Me.Configuration.Edition
        Dialog.SetColors(Me.Configuration.BackColor, Me.Configuration.ForeColor)

        ' An evaluation license replaces the assembly description with the trial end date in the
        ' current culture's short date form; other license types show the configured description.
        If Loader.PartialFrame.LicenseType = LicenseType.Evaluation Then
            Dialog.AssemblyDescription = "Trial period will expire: " & Loader.PartialFrame.EvaluationPeriodEndDate.ToShortDateString
        Else
            Dialog.AssemblyDescription = Me.Configuration.AboutInfo.AssemblyDescription
        End If
        Dialog.AssemblyProduct = Me.Configuration.AboutInfo.AssemblyProduct
        Dialog.AssemblyVersion = Me.Configuration.AboutInfo.AssemblyVersion
        Dialog.AssemblyCopyright = Me.Configuration.AboutInfo.AssemblyCopyright
        Dialog.AssemblyCompany = Me.Configuration.AboutInfo.AssemblyCompany
        Dialog.AssemblyTrademark = Me.Configuration.AboutInfo.AssemblyTrademark
        Dialog.CompanyWebsite = Me.Configuration.AboutInfo.CompanyWebsite
        Dialog.SupportEmail = Me.Configuration.AboutInfo.SupportEmail
        Dialog.SupportPhone = Me.Configuration.AboutInfo.SupportPhone
        Dialog.SupportAddress = Me.Configuration.AboutInfo.SupportAddress
        Dialog.ShowRegistration = Me.Configuration.AboutInfo.ShowRegistration
        Dialog.RegisteredUser = Me.Configuration.AboutInfo.RegisteredUser
        Dialog.AllowLicenseBorrowing = Me.Configuration.AboutInfo.AllowLicenseBorrowing

        ' The license line follows the loader's license type; a shared license also checks
        ' read-only, and unlisted types fall to Case Else.
        Dim license As LicenseType = Loader.PartialFrame.LicenseType
        Select Case license
            Case LicenseType.Full
                Dialog.LicenseText = ""
            Case LicenseType.Plugin
                Dialog.LicenseText = String.Empty
            Case LicenseType.Shared
                If Loader.PartialFrame.IsReadOnly Then
                    Dialog.LicenseText = ""
                Else
                    Dialog.LicenseText = ""
                End If
            Case LicenseType.Evaluation
                Dialog.LicenseText = "WebMEP4 Evaluation"
            Case LicenseType.Borrowed
                Dialog.LicenseText = ""
            Case Else
                Dialog.LicenseText = String.Empty
        End Select

        Dialog.ShowDialog(Me)

        ' The typed user is written back only when registration was shown, so a hidden field
        ' cannot overwrite the stored value.
        If Me.Configuration.AboutInfo.ShowRegistration Then
            Me.Configuration.AboutInfo.RegisteredUser = Dialog.RegisteredUser
        End If

        ' Borrowing needs both the configured permission and the user's request; handlers report
        ' through the same args object, and a warning appears only for a failure that carries a
        ' message.
        If Me.Configuration.AboutInfo.AllowLicenseBorrowing AndAlso Dialog.BorrowLicense Then
            Dim borrowArgs As New BorrowLicenseRequestEventArgs(False)
            RaiseEvent BorrowLicenseRequested(Me, borrowArgs)
            If borrowArgs.Failed AndAlso Not String.IsNullOrEmpty(borrowArgs.ErrorMessage) Then
                UITools.ShowWarning("", "" & borrowArgs.ErrorMessage, Me)
            End If
        End If

        If Not Dialog.DeactivateLicense Then
            Dialog = Nothing
            Return
        End If
        Dialog = Nothing

        ' Handlers report the outcome in deactivateArgs; on failure a warning shows their message
        ' and the frame stays open, on success an information box appears and the frame closes.
        Dim deactivateArgs As New LicenseDeactivateRequestEventArgs(True)
        RaiseEvent LicenseDeactivateRequested(Me, deactivateArgs)
        If deactivateArgs.Failed Then
            UITools.ShowWarning("", "" & deactivateArgs.ErrorMessage, Me)
            Return
        End If

        UITools.ShowInformation("", "", Me)
        Me.Close()
    End Sub

    Private Sub _cubePlayer_ControlTypeChanged(sender As CubePlayer, e As EventArgs)
        Me.ActivateCubePlayerControl()
    End Sub

End Class
End Namespace
