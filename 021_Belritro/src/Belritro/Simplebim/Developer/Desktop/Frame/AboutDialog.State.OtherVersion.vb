' Members of AboutDialog.State that nothing calls (another version of the dialog, with link labels, disclaimer
' and licence-terms controls no designer file declares): moved whole, kept out of the build (README).
Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

#Region "Properties"

    ''' <summary>
    ''' Sets the current title.
    ''' </summary>
    ''' 
    Friend WriteOnly Property CurrentTitle As String
        Set
            ' A blank or whitespace title clears _productName, so the window text is only the
            ' fixed prefix and the title label is empty. Otherwise the label reads name, a space,
            ' then Application.ProductVersion: a name N and a version V give "N V".
            If (String.IsNullOrWhiteSpace(Value)) Then
                _productName = ""
                Me.Text = ("Über " & _productName)
                DialogTitleLabel.Text = _productName
            Else
                _productName = Value
                DialogTitleLabel.Text = String.Concat(_productName, " ", Application.ProductVersion)
                Me.Text = ("Über " & _productName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the current logo.
    ''' </summary>
    ''' 
    Friend WriteOnly Property CurrentLogo As System.Drawing.Bitmap
        Set
            ' Nothing leaves the current image in place.
            If (Value IsNot Nothing) Then
                LogoPictureBox.Image = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A blank value falls back to a fixed default text. In both cases a fixed suffix is appended;
    ''' the base is replaced on every set, so the suffix never piles up.
    ''' </summary>
    Friend WriteOnly Property CurrentDescription1 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                CopyrightLabel.Text = "Simplebim Developer by"
            Else
                CopyrightLabel.Text = Value
            End If

            CopyrightLabel.Text = String.Concat(CopyrightLabel.Text, " Belritro GmbH")
        End Set
    End Property

    Friend WriteOnly Property CurrentDescription2 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                DisclaimerLabel.Text = ""
            Else
                DisclaimerLabel.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentDescription3 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                DisclaimerLabel1.Text = String.Empty
            Else
                DisclaimerLabel1.Text = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' CurrentLink1 to CurrentLink6 each own one row of LinksTableLayoutPanel, rows 0 to 5 in
    ''' order. A blank value sets that row's height to 0 and hides both of its labels. A later
    ''' non-blank value only sets the first label's text and does not restore the height or
    ''' visibility.
    ''' </summary>
    Friend WriteOnly Property CurrentLink1 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(0).Height = 0.0F
                LinkLabelWebsite.Visible = False
                LinkLabelWebsite1.Visible = False
            Else
                LinkLabelWebsite.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentLink2 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(1).Height = 0.0F
                LinkLabelSLA.Visible = False
                LinkLabelSLA1.Visible = False
            Else
                LinkLabelSLA.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentLink3 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(2).Height = 0.0F
                LinkLabelGitHub.Visible = False
                LinkLabelGitHub1.Visible = False
            Else
                LinkLabelGitHub.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentLink4 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(3).Height = 0.0F
                LinkLabelDemo.Visible = False
                LinkLabelDemo1.Visible = False
            Else
                LinkLabelDemo.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentLink5 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(4).Height = 0.0F
                LinkLabelVideo.Visible = False
                LinkLabelVideo1.Visible = False
            Else
                LinkLabelVideo.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentLink6 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                LinksTableLayoutPanel.RowStyles(5).Height = 0.0F
                LinkLabelGuide.Visible = False
                LinkLabelGuide1.Visible = False
            Else
                LinkLabelGuide.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentDescription4 As String
        Set
            If (String.IsNullOrWhiteSpace(Value)) Then
                ' An AutoSize row ignores its Height, so the row is switched to Absolute before
                ' being set to 0.
                LinksTableLayoutPanel.RowStyles(6).SizeType = System.Windows.Forms.SizeType.Absolute
                LinksTableLayoutPanel.RowStyles(6).Height = 0.0F
                DisclaimerLabel2.Visible = False
            Else
                DisclaimerLabel2.Text = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property CurrentDescription5 As String
        Set
            ' A blank value clears the label and collapses row 1 of the disclaimer panel.
            If (String.IsNullOrWhiteSpace(Value)) Then
                DisclaimerLabel3.Text = ""
                DisclaimerTableLayoutPanel.RowStyles(1).Height = 0.0F
            Else
                DisclaimerLabel3.Text = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the visibility of the license terms check box.
    ''' </summary>
    ''' 
    Friend WriteOnly Property ShowLicenseTermsCheckBox As Boolean
        Set
            LicenseTermsCheckBox.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets that license terms have been accepted.
    ''' </summary>
    ''' 
    Friend WriteOnly Property LicenseTermsAccepted As Boolean
        Set
            ' Only True has an effect, so False never hides the status or resets
            ' _licenseTermsAccepted; acceptance can only be switched on here.
            If (Value) Then
                LicenseStatusLabel.Text = GetLicenseAcceptanceText()
                LicenseStatusLabel.Visible = True
                _licenseTermsAccepted = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the state of the license terms check box.
    ''' </summary>
    ''' 
    Friend Property LicenseTermsChecked As Boolean
        Get
            Return LicenseTermsCheckBox.Checked
        End Get
        Set
            ' Each True set appends the expiration text to the website link again, so setting it
            ' twice appends it twice.
            LicenseTermsCheckBox.Checked = Value

            If (Value) Then
                LinkLabelWebsite.Text = String.Concat("", LinkLabelWebsite.Text, GetLicenseExpirationText())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the application is about to close.
    ''' </summary>
    ''' 
    Friend ReadOnly Property IsClosing As Boolean
        Get
            ' Reads _closing, which nothing shown in this class ever sets.
            Return _closing
        End Get
    End Property

    Friend WriteOnly Property LicenseStatusVisible As Boolean
        Set
            LicenseStatusLabel.Visible = Value
        End Set
    End Property

    Friend WriteOnly Property LicenseStatusText As String
        Set
            LicenseStatusLabel.Text = Value
        End Set
    End Property

#End Region

#Region "Methods"

    Friend Sub SetLicenseInformation(licenseText As String, licenseDetails As String)
        LicenseInfoLabel.Text = licenseText
    End Sub

    ''' <summary>
    ''' Async call of license terms view.
    ''' </summary>
    ''' 
    Private Sub ShowLicenseTerms(sender As Object, e As EventArgs)
        ShowDialogAsync("", Nothing)
    End Sub

    ''' <summary>
    ''' Async call of third party licenses.
    ''' </summary>
    ''' 
    Private Sub ShowThirdPartyLicenses(sender As Object, e As EventArgs)
        ' The third-party licence dialog opens only when the platform supplies non-blank text.
        If (Not String.IsNullOrWhiteSpace(_platform.ThirdPartyLicenses)) Then
            ShowDialogAsync(_platform.ThirdPartyLicenses, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A desktop ModuleInfo is named domain or action, or else service. Any other info is tested
    ''' against preference, dialog, SQL command, panel manager and file dialog in that order, and
    ''' the first match wins. An info matching none of them gets the service name.
    ''' </summary>
    Private Function GetModuleName(info As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleInfo) As String
        If TypeOf info Is Belritro.Simplebim.Developer.Desktop.Loader.ModuleInfo Then
            If Belritro.Simplebim.Developer.Desktop.Framework.Client.CoreModuleIdentifiers.IsDomainModule(DirectCast(info, Belritro.Simplebim.Developer.Desktop.Loader.ModuleInfo)) Then
                Return "Domain Lazy load"
            ElseIf Belritro.Simplebim.Developer.Desktop.Framework.Client.CoreModuleIdentifiers.IsActionModule(DirectCast(info, Belritro.Simplebim.Developer.Desktop.Loader.ModuleInfo)) Then
                Return "Arbeitsschritt Lazy load"
            End If

            Return "Service Lazy load"
        End If

        If (PrefsModuleIdentifiers.ActivatePreferenceModule(info)) Then
            Return "Einstellungen Lazy load"
        ElseIf Belritro.Simplebim.Developer.Desktop.Common.View.ModuleIdentifiers.ActivateDialog(info) Then
            Return "Dialog Lazy load"
        ElseIf SqlCommandIdentifiers.ActivateSqlCommandNavigator(info) Then
            Return "SQL Kommando"
        ElseIf Belritro.Simplebim.Developer.Desktop.Framework.Client.CoreModuleIdentifiers.ActivatePanelManager(info) Then
            Return "Panelmanager"
        ElseIf Belritro.Simplebim.Developer.Desktop.Framework.Client.CoreModuleIdentifiers.ActivateFileDialogResolver(info) Then
            Return "Filedialog"
        End If

        Return "Service Lazy load"
    End Function

    ''' <summary>
    ''' Scans the keys with a current-culture, case-insensitive match regardless of the dictionary's
    ''' own comparer. If keys differ only by case, the first one enumerated wins. On False,
    ''' propertyValue is left as the caller passed it.
    ''' </summary>
    Private Function TryGetOverrideProperty(properties As Dictionary(Of String, String), propertyName As String, ByRef propertyValue As String) As Boolean
        For Each entry As KeyValuePair(Of String, String) In properties
            If (entry.Key.Equals(propertyName, StringComparison.CurrentCultureIgnoreCase)) Then
                propertyValue = entry.Value
                Return True
            End If
        Next

        Return False
    End Function

#End Region

End Class
End Namespace
