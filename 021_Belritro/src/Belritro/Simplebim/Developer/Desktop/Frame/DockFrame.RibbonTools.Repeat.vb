' Turns each ribbon click into a frame action by switching first on the click's context and, for
' built-in tools, on a key compared against string-table entries. The handler reads the event's
' Key, Tag, Tooltip, Canvas and ToolGuid and passes the work on to the cube manager, the workspace
' manager, the model player, the active player and the frame configuration. Some branches raise
' the frame's own events: ribbon tool click, license borrow and license deactivation. Subscribers
' to the borrow and deactivation events report back through the Cancel and Message properties of
' the event arguments. Recent-file and import branches read a file path from the Tooltip and, for
' imports, a Guid string from the Tag.
Imports System.IO
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Licensing
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.UI.Common
Imports Belritro.simplebim.Developer.Core.UI.Common.Palette
Imports Belritro.simplebim.Developer.Desktop.Common
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling.Runtime
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Environment
Imports App.RibbonState
Imports RibbonEvents
Imports ResourceStrings

Namespace Belritro.simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Routes every ribbon click by its context. Built-in tools are matched by key, while
        ''' palettes, canvases, dravarex, model views, workspaces, dedravarex and tools are
        ''' matched by their tool Guid.
        ''' </summary>
        Private Sub DispatchRibbonTool(ByVal sender As LateBoundHelpers, ByVal e As RibbonTabContextEventArgs)

            ' Only the branch for the click's context runs. A context with no Case here falls
            ' through and does nothing.
            Select Case e.Context

                Case RibbonContext.BuiltInTool

                    ' Each Case below fetches its entry from the string table when it is compared,
                    ' so matching follows the current table. If two entries held the same text,
                    ' only the first matching Case would run.
                    Dim key As String = CType(e.Key, String)

                    Select Case key

                        Case StringTable.GetString(20456)

                            ' This call passes only the flag. The recent-file branch below uses
                            ' the overload that also takes a path.
                            OpenCubeFromFile(False)

                        Case StringTable.GetString(20478)

                            ' When the atlas names a default merge layer, the cube is merged
                            ' straight into it. Otherwise the file-based merge is used.
                            If Not Me.ControlAtlas.DefaultCubeMergeLayer Is Nothing Then
                                Me.CubeManager.MergeCubeIntoLayer(Me.ControlAtlas.DefaultCubeMergeLayer)
                            Else
                                Me.CubeManager.MergeCubeFromFile()
                            End If

                        Case StringTable.GetString(20502)

                            ' For this key the Tooltip carries the file path. The path is checked
                            ' on disk before opening, so a moved or deleted file gives a warning
                            ' naming the path instead of an open attempt.
                            Dim filePath As String = e.Tooltip.ToString()
                            Dim fileInfo As New FileInfo(filePath)

                            If fileInfo.Exists Then
                                OpenCubeFromFile(filePath, False)
                            Else
                                MessageDialog.ShowWarning(StringTable.GetString(20522), StringTable.GetString(20554) & filePath & StringTable.GetString(20576), Me)
                            End If

                        Case StringTable.GetString(20666)

                            ' Save-as starts from the frame's current file path.
                            Me.CubeManager.SaveCubeAs(Me.CurrentFilePath)

                        Case StringTable.GetString(20688)

                            Me.CubeManager.SaveCube()

                        Case StringTable.GetString(20716)

                            ' The new model takes its name from the string table and its view from
                            ' the atlas default model view Guid.
                            Me.CubeManager.NewModel(StringTable.GetString(20738), Me.ControlAtlas.DefaultModelViewGuid)

                        Case StringTable.GetString(20760)

                            ' Imports with an empty path and the atlas default cubifier. Only the
                            ' branch below supplies a real path.
                            Me.CubeManager.ImportModel("", Me.ControlAtlas.Dravarex.DefaultCubifier, Me.ControlAtlas.DefaultModelViewGuid)

                        Case StringTable.GetString(20788)

                            ' Here the Tooltip holds the file path and the Tag holds the Guid text
                            ' of the ControlAtlas.Dravarex entry to import with. The file check
                            ' runs before the Guid is looked up.
                            Dim filePath As String = e.Tooltip.ToString()
                            Dim fileInfo As New FileInfo(filePath)

                            If fileInfo.Exists Then

                                ' New Guid throws FormatException when the Tag is not Guid text,
                                ' including a Nothing Tag, which CStr turns into an empty string.
                                ' The Tag is parsed twice, once for Contains and once for the
                                ' indexer.
                                If Me.ControlAtlas.Dravarex.Contains(New Guid(CStr(e.Tag))) Then
                                    Dim cubifier As DravaRexequence = Me.ControlAtlas.Dravarex(New Guid(CStr(e.Tag)))
                                    Me.CubeManager.ImportModel(filePath, cubifier, Me.ControlAtlas.DefaultModelViewGuid)
                                Else
                                    ' An unknown Guid warns the user and writes the Tag text to
                                    ' the trace output, so the missing entry can be identified.
                                    MessageDialog.ShowWarning(StringTable.GetString(20960), StringTable.GetString(21006), Me)
                                    Trace.WriteLine(StringTable.GetString(21190) & CStr(e.Tag))
                                End If

                            Else
                                MessageDialog.ShowWarning(StringTable.GetString(20816), StringTable.GetString(20848) & filePath & StringTable.GetString(20870), Me)
                            End If

                        Case StringTable.GetString(21254)

                            ' Exports the active model view with an empty path and the default
                            ' decubifier from ControlAtlas.Dedravarex. Only a Failed result is
                            ' reported to the user.
                            Dim result As Belritro.simplebim.Developer.Core.OperationResultInfo = CType(Me.CubeManager.ExportModel(Me.ModelPlayer.ActiveModelView.ModelView, "", Me.ControlAtlas.Dedravarex.DefaultDecubifier), Belritro.simplebim.Developer.Core.OperationResultInfo)

                            If result.Result = OperationResult.Failed Then

                                ' When the failure carries an exception, the user is asked whether
                                ' to copy the details. Without an exception, a generic error
                                ' message is shown.
                                If Not result.Exception Is Nothing Then

                                    Dim answer As DialogResult = MessageDialog.AskYesNo(StringTable.GetString(21444), String.Format(StringTable.GetString(21492), result.Exception.Message, Environment.NewLine), Me)

                                    If answer = DialogResult.Yes Then
                                        ' The copied text holds the exception message and its
                                        ' stack trace, with a newline passed in as a format
                                        ' argument.
                                        Clipboard.SetText(String.Format(StringTable.GetString(21890), result.Exception.Message, Environment.NewLine, result.Exception.StackTrace))
                                    End If

                                Else
                                    MessageDialog.ShowError(StringTable.GetString(21282), StringTable.GetString(21330), Me)
                                End If

                            End If

                        Case StringTable.GetString(21912)

                            Me.CubeManager.CloseCube()

                        Case StringTable.GetString(21936)

                            ' The About dialog is filled from ControlAtlas and the global license
                            ' manager before it is shown. The user's choices are read back from
                            ' its properties afterwards.
                            Dim aboutDialog As AboutDialog = New AboutDialog(_moduleLoader, CType(_frameConfiguration.PlatformExtension, PlatformExtension))

                            aboutDialog.ApplicationName = Application.ProductName
                            aboutDialog.LogoImage = Me.ControlAtlas.ApplicationBitmap

                            ' A Version object, when present, takes precedence over the free-form
                            ' version text.
                            If Me.ControlAtlas.ApplicationVersion Is Nothing Then
                                aboutDialog.VersionText = Me.ControlAtlas.ApplicationVersionText
                            Else
                                aboutDialog.VersionText = Me.ControlAtlas.ApplicationVersion.ToString()
                            End If

                            aboutDialog.CopyrightText = Me.ControlAtlas.ApplicationCopyright
                            aboutDialog.EnvironmentText = Me.ControlAtlas.EnvironmentInfo
                            aboutDialog.WarningsSuppressed = Me.ControlAtlas.AboutWarningsSuppressed
                            aboutDialog.SetVersions(Me.ControlAtlas.CoreVersion, Me.ControlAtlas.FrameVersion)

                            ' Development licenses show their expiry date between two string-table
                            ' fragments instead of the license info's type text.
                            If GlobalLicenseManager.ApplicationLicense.LicenseType = LicenseType.Development Then
                                Dim expiry As DateTime = GlobalLicenseManager.ApplicationLicense.Expiry
                                aboutDialog.LicenseTypeText = StringTable.GetString(21950) & expiry.ToShortDateString() & StringTable.GetString(21998)
                            Else
                                aboutDialog.LicenseTypeText = Me.ControlAtlas.LicenseInfo.LicenseType
                            End If

                            aboutDialog.HolderNameText = Me.ControlAtlas.LicenseInfo.HolderName
                            aboutDialog.CompanyText = Me.ControlAtlas.LicenseInfo.HolderCompany
                            aboutDialog.EmailText = Me.ControlAtlas.LicenseInfo.HolderEmail
                            aboutDialog.PhoneText = Me.ControlAtlas.LicenseInfo.HolderPhone
                            aboutDialog.LicenseKeyText = Me.ControlAtlas.LicenseInfo.LicenseKey
                            aboutDialog.AdditionalInfoText = Me.ControlAtlas.LicenseInfo.AdditionalInfo
                            aboutDialog.ReleaseLicenseAllowed = Me.ControlAtlas.LicenseInfo.AllowReleaseLicense
                            aboutDialog.ReleaseCaptionText = Me.ControlAtlas.LicenseInfo.ReleaseLicenseCaption
                            aboutDialog.ReleaseMessageText = Me.ControlAtlas.LicenseInfo.ReleaseLicenseMessage
                            aboutDialog.BorrowCheckboxVisible = Me.ControlAtlas.LicenseInfo.ShowBorrowCheckbox
                            aboutDialog.Borrowed = Me.ControlAtlas.LicenseInfo.NetworkLicenseBorrowed
                            aboutDialog.BorrowButtonVisible = Me.ControlAtlas.LicenseInfo.ShowBorrowButton

                            ' Each license type gets its own short message. Noncommercial splits
                            ' on the academic flag, while Commercial and any unlisted type get an
                            ' empty message.
                            Select Case GlobalLicenseManager.ApplicationLicense.LicenseType
                                Case LicenseType.Evaluation
                                    aboutDialog.LicenseMessageText = GlobalLicenseManager.EvaluationShortMessage
                                Case LicenseType.Development
                                    aboutDialog.LicenseMessageText = GlobalLicenseManager.DevelopmentShortMessage
                                Case LicenseType.Prerelease
                                    aboutDialog.LicenseMessageText = GlobalLicenseManager.PrereleaseShortMessage
                                Case LicenseType.Commercial
                                    aboutDialog.LicenseMessageText = ""
                                Case LicenseType.Noncommercial
                                    If GlobalLicenseManager.ApplicationLicense.IsAcademic Then
                                        aboutDialog.LicenseMessageText = GlobalLicenseManager.AcademicShortMessage
                                    Else
                                        aboutDialog.LicenseMessageText = GlobalLicenseManager.NoncommercialShortMessage
                                    End If
                                Case Else
                                    aboutDialog.LicenseMessageText = ""
                            End Select

                            ' ShowDialog blocks until the dialog closes, so everything below acts
                            ' on the user's final choices.
                            aboutDialog.ShowDialog(Me)

                            ' The borrow checkbox value is written back only when the checkbox was
                            ' shown, so a hidden checkbox cannot change the stored borrowed state.
                            If Me.ControlAtlas.LicenseInfo.ShowBorrowCheckbox Then
                                Me.ControlAtlas.LicenseInfo.NetworkLicenseBorrowed = aboutDialog.BorrowLicenseChecked
                            End If

                            If Me.ControlAtlas.LicenseInfo.ShowBorrowButton AndAlso aboutDialog.BorrowRequested Then

                                ' The borrow itself is left to BorrowLicenseRequested subscribers.
                                ' An error appears only when they set Cancel and also supply a
                                ' non-empty Message.
                                Dim borrowArgs As New BorrowLicenseRequestEventArgs(False)

                                RaiseEvent BorrowLicenseRequested(Me, borrowArgs)

                                If borrowArgs.Cancel AndAlso Not String.IsNullOrEmpty(borrowArgs.Message) Then
                                    MessageDialog.ShowError(StringTable.GetString(22004), StringTable.GetString(22036) & borrowArgs.Message, Me)
                                End If

                            End If

                            If aboutDialog.ReleaseLicenseRequested Then

                                aboutDialog = Nothing

                                ' Deactivation is left to LicenseDeactivateRequested subscribers,
                                ' and the outcome is read from the same arguments object after the
                                ' event returns.
                                Dim deactivateArgs As New LicenseDeactivateRequestEventArgs(True)

                                RaiseEvent LicenseDeactivateRequested(Me, deactivateArgs)

                                ' A cancelled deactivation shows the subscriber's message and
                                ' keeps the frame open. Otherwise an information message is shown
                                ' and the frame closes.
                                If deactivateArgs.Cancel Then
                                    MessageDialog.ShowError(StringTable.GetString(22100), StringTable.GetString(22140) & deactivateArgs.Message, Me)
                                Else
                                    MessageDialog.ShowInformation(StringTable.GetString(22210), StringTable.GetString(22250), Me)
                                    Me.Close()
                                End If

                            Else
                                aboutDialog = Nothing
                            End If

                        Case StringTable.GetString(22362)

                            ' Opens the runtime application styling editor over this form, passing
                            ' the product name.
                            Dim styler As New AppStylistRuntime()
                            styler.ShowRuntimeApplicationStylingEditor(Me, Application.ProductName)

                        Case StringTable.GetString(22394)

                            ' Closing goes through Form.Close, so the form's normal closing events
                            ' still run.
                            Me.Close()

                    End Select

                Case RibbonContext.ContextTool

                    ' Context tools are forwarded by key to the canvas carried in the event
                    ' arguments.
                    e.Canvas.ActivateTool(e.Key)

                Case RibbonContext.ApplicationTool

                    ' Application tools are not handled in this method. They are raised again as
                    ' RibbonToolClick with the key, text and tooltip for subscribers to act on.
                    RaiseEvent RibbonToolClick(Me, New ApplicationToolClickEventArgs(CType(e.Key, String), CType(e.Text, String), e.Tooltip))

                ' Canvases are activated by tool Guid through the workspace manager.
                Case RibbonContext.Canvas

                    'handle canvases
                    Me.WorkspaceManager.ActivateCanvas(e.ToolGuid, True)

                Case RibbonContext.Palette

                    ' Palettes create a pane from the tool Guid.
                    Me.InstantiatePane(e.ToolGuid)

                Case RibbonContext.Cubifier

                    Dim cubifier As DravaRexequence = Nothing

                    ' Dravarex here come from the frame configuration, not from
                    ' ControlAtlas.Dravarex used for file imports. An unconfigured Guid makes the
                    ' click do nothing.
                    If _frameConfiguration.Dravarex.Contains(e.ToolGuid) Then

                        'get cubifier for this tool
                        cubifier = _frameConfiguration.Dravarex(e.ToolGuid)
                        Me.CubeManager.ImportModel("", cubifier, Me.ControlAtlas.DefaultModelViewGuid)
                    End If

                Case RibbonContext.Layer

                Case RibbonContext.ModelView

                    ' Finds existing instances of the clicked model view in the active model.
                    ' ActivePlayer is cast to CubePlayer, so any other player type raises
                    ' InvalidCastException here.
                    Dim activeGuids As List(Of Guid) = CType(Me.ActivePlayer, CubePlayer).GetModelViewInstanceGuids(CType(Me.ModelPlayer.ActiveModel, Model), e.ToolGuid)
                    Dim modelViewGuid As Guid

                    'if instances exist activate first, otherwise instantiate
                    If activeGuids.Count = 0 Then

                        ' With no instances, a new view is added to the active model and its Guid
                        ' is used. With several instances, the first Guid in the returned list is
                        ' reused.
                        Dim modelView As ModelView = CType(Me.ActivePlayer.AddModelView(e.ToolGuid, Me.ModelPlayer.ActiveModel), ModelView)
                        modelViewGuid = modelView.Guid
                    Else

                        modelViewGuid = activeGuids(0)

                    End If

                    ' Either way the chosen view is activated, so repeated clicks return to the
                    ' same first instance instead of adding another.
                    Me.ModelPlayer.ActivateModelView(modelViewGuid)

                ' Workspaces are loaded by tool Guid, with Nothing passed as the second argument.
                Case RibbonContext.Workspace

                    'load workspace file
                    Me.WorkspaceManager.LoadWorkspace(e.ToolGuid, Nothing)

                Case RibbonContext.Decubifier

                    Dim decubifier As DedravaRexequence = Nothing

                    ' As in the Cubifier branch, the lookup uses the frame configuration's
                    ' Dedravarex, not the atlas default used by the built-in export key. An
                    ' unconfigured Guid makes the click do nothing.
                    If _frameConfiguration.Dedravarex.Contains(e.ToolGuid) Then

                        'get decubifier for this tool
                        decubifier = _frameConfiguration.Dedravarex(e.ToolGuid)
                        Me.CubeManager.ExportModel(Me.ModelPlayer.ActiveModelView.ModelView, "", decubifier)
                    End If

                Case RibbonContext.Tool

                    ' Tools are run through the model player by Guid, with True and this form
                    ' passed along.
                    Me.ModelPlayer.RunTool(e.ToolGuid, True, Me)

            End Select

        End Sub

    End Class
End Namespace
