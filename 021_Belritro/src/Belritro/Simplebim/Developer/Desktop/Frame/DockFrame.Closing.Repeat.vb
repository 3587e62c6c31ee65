' Closing and startup logic for the dock frame, plus checks that match configured sequences and
' workspace layouts against the modules the loader has found. The FormClosing handler works in
' stages, and each stage can cancel: a no-reason event, a save prompt for a tampered workspace,
' and a FrameClosing event. Only when none of them cancels does it force the workspace closed,
' close the cube and unload the add-ons. The private helpers read the shared _moduleLoader and
' Configuration and report problems through WriteError instead of throwing. ImportMissingDravarex
' is the only helper without its own Try, so its exceptions reach the caller.
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Components.Library
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame
        Inherits System.Windows.Forms.Form

#Region "Fields"

        '*******************************************************************************
        '*
        '* Members
        '*
        '*******************************************************************************

        Private _moduleLoader As Developer.Desktop.Loader.ModuleLoader
        ''' <summary>
        ''' Add-ons to unload when the frame closes. The close path sets it to Nothing after
        ''' unloading, so a later closing pass skips the loop.
        ''' </summary>
        Private _installedAddons As List(Of IDesktopAddonModule)

#End Region

#Region "Events"

        '*******************************************************************************
        '*
        '* Events
        '*
        '*******************************************************************************

#End Region

#Region "Eventhandler"

        '*******************************************************************************
        '*
        '* Event Handler
        '*
        '*******************************************************************************

        Private Sub DockFrame_FormClosing(
                ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
            '
            ' IF OK IS TO CLOSE....
            '
            Try

                '
                ' Callback if some functions are left before the real close runs
                '
                If e.CloseReason = CloseReason.None Then
                    ' Raised only when CloseReason is None, so handlers can finish pending work
                    ' and veto the close before any other check runs.
                    Dim noReasonArgs As New FrameClosingEventArgs(e.CloseReason, True, False)
                    RaiseEvent FrameClosingForNoReason(Me, noReasonArgs)


                    ' Forwards only a veto: a handler that leaves Cancel False cannot clear a
                    ' cancel that is already set.
                    If noReasonArgs.Cancel Then
                        e.Cancel = True
                    End If
                End If

                '
                ' IF NOT SAME, CANCELL CLOSE NOW....
                ' 
                ' This is a MUST, so we cancel the close action, not because it
                ' is wrong. We cancel the close action, in order to start the next step!
                If e.Cancel Then Return

                '
                ' Show dialog asking to save workspace irrespective of Licence type
                '
                If e.CloseReason = CloseReason.UserClosing Then
                    ' Configuration, Workspace and BuiltInFunctions must all be present; if any is
                    ' Nothing, the save prompt is skipped and closing continues.
                    If Me.Configuration IsNot Nothing Then
                        If Me.Workspace IsNot Nothing Then
                            If Me.BuiltInFunctions IsNot Nothing Then

                                '
                                ' Only ask, if user installed core modules
                                ' we dont want to annoy user when first using the program!
                                '
                                If Configuration.CoreModulesInstalled Then

                                    '
                                    ' IF aside with workspace, save changes...
                                    '
                                    If (Workspace.Status = Developer.Desktop.Workspace.WorkspaceStatus.Tampered) Then
                                        '
                                        ' Simply cancel the close for
                                        ' for showing the warning message box.....
                                        '
                                        e.Cancel = Not Me.BuiltInFunctions.ProceedAsidePendingLayoutChanges()

                                    End If

                                End If


                            End If
                        End If
                    End If

                End If

                '
                ' DONT RUN A SECOND TIME IF ALREADY CANCELLED
                ' 
                If e.Cancel Then Return

                '
                ' REPORT OF EVERYTHING GONE WELL. VALIDATE THROUGH EVENT CANCEL
                '
                Dim closingArgs As FrameClosingEventArgs
                ' The second constructor argument is True only for a user-initiated close, so
                ' FrameClosing handlers can tell user closes from system closes.
                If e.CloseReason = CloseReason.UserClosing Then
                    closingArgs = New FrameClosingEventArgs(e.CloseReason, True, False)
                Else
                    closingArgs = New FrameClosingEventArgs(e.CloseReason, False, False)
                End If
                ' Subscribers answer through the Abort and Cancel properties of closingArgs, which
                ' are read right after this returns.
                RaiseEvent FrameClosing(Me, closingArgs)

                '
                ' IF WORKFLOW STOPPED, BY VALIDATING AT START OF 
                ' BY CANCELL CLOSE NOW....
                '
                If closingArgs.Abort And closingArgs.Cancel Then
                    ' Both flags must be set to keep the form open. Because And evaluates both
                    ' sides, Cancel alone or Abort alone lets the shutdown below run.
                    e.Cancel = True
                Else

                    '
                    ' FORCE WORKFLOW CLOSING
                    '
                    If (Workspace IsNot Nothing) AndAlso (Workspace.Status = Developer.Desktop.Workspace.WorkspaceStatus.Busy Or Workspace.Status = Developer.Desktop.Workspace.WorkspaceStatus.Tampered) Then
                        ' A Busy or Tampered workspace is forced closed, because the user has
                        ' already passed the save prompt or the close is not user-initiated.
                        Workspace.ForceClosing(True)
                    End If

                    If (Cube IsNot Nothing) Then
                        ' Runs after the workspace is forced closed and before the add-ons unload,
                        ' which keeps the shutdown order the same on each close.
                        Cube.Close()
                    End If

                    '
                    ' Unload all addon modules
                    '
                    If Me._installedAddons IsNot Nothing Then
                        For Each addonModule As IDesktopAddonModule In Me._installedAddons
                            ' Unload is called once for each add-on in list order. If one throws,
                            ' the Catch below ends the loop and the rest stay loaded.
                            addonModule.Unload()
                        Next
                        Me._installedAddons = Nothing
                    End If

                End If

            Catch ex As Exception
                ' The exception is logged and not rethrown, so the form closes or stays open
                ' according to whatever e.Cancel held when it was thrown.
                WriteError(INFO_855.JPVlZq9Kvt(29702), ex)
            End Try

        End Sub

        ''' <summary>
        ''' Style is applied before any message box, so a trial message shown on load already uses
        ''' the application style.
        ''' </summary>
        Private Sub DockFrame_Load(
            ByVal sender As Object, ByVal e As EventArgs)

            ApplyApplicationStyle(Me.StyleLibrary)

            ' The trial result message box appears only when the cube service reports
            ' LicenseType.Binary.
            If CoreServices.RuntimeFramework.SystemService.CubeService.LicenseType = Developer.Core.Licensing.LicenseType.Binary Then

                '
                ' Just output what left
                '
                ShowTrialResultMessageBox(GeneralText, MainMenu, Me)

            End If

        End Sub

#End Region

#Region "Method (Private)"

        '******************************************************
        '
        '   PRIVATE 
        '
        '******************************************************

        Private Sub UpdateDravaRexequences()
            ' Opens a log scope that the outer Finally closes, so begin and end stay paired even
            ' when the loop throws.
            WriteMethodBegin(INFO_855.JPVlZq9Kvt(29776))

            Try

                '
                ' Check guid and set module guid in
                ' sequence if module is found.
                '
                For Each sequence As Developer.Core.Runtime.Exchange.DravaRexequence In Me.Configuration.Sequences
                    '
                    ' Write info to logfile
                    '
                    WriteMethodBegin(String.Format(INFO_855.JPVlZq9Kvt(29838), sequence.Author, sequence.TypeGuid))
                    ' Each sequence has its own Try, so an error in one sequence is logged and the
                    ' loop goes on to the next.
                    Try

                        '
                        ' Check if cube is part of module
                        '
                        If Me._moduleLoader.AddonModuleExist(sequence.ModuleGuid) = False Then
                            ' A sequence whose module the loader does not know is only logged. Its
                            ' fields are left unchanged and its cubifier ids are not checked.
                            WriteError(INFO_855.JPVlZq9Kvt(29886) & sequence.ModuleGuid.ToString)
                        Else

                            '
                            ' Get addon moduleinfo
                            '
                            Dim moduleInfo As Developer.Core.Runtime.Loader.ModuleInfo = DirectCast(Me._moduleLoader.AddonModuleInfo(sequence.ModuleGuid), Developer.Core.Runtime.Loader.ModuleInfo)

                            '
                            ' update author, related datalists and revision
                            '
                            If String.IsNullOrEmpty(sequence.Author) Then
                                ' Only missing values are filled, so a set author survives. For
                                ' example, Author "" with module author "A" becomes "A", while
                                ' Author "B" stays "B".
                                sequence.Author = moduleInfo.Author
                            End If

                            '
                            ' update author, related datalists and revision
                            '
                            If String.IsNullOrEmpty(sequence.Revision) Then
                                ' Like Author, an empty string counts as missing here, not only
                                ' Nothing.
                                sequence.Revision = moduleInfo.Revision
                            End If

                            '
                            ' update author, related datalists and revision
                            '
                            If sequence.Copyright Is Nothing Then
                                sequence.Copyright = moduleInfo.Copyright
                            End If
                            '
                            ' parse addons
                            '
                            For Each cubifierId As Guid In sequence.CubifierIds
                                ' Known extension ids are skipped, so only unresolved cubifier ids
                                ' reach the error log.
                                If Me._moduleLoader.ExtensionExists(cubifierId) Then
                                    Continue For
                                End If
                                ' Each missing id is logged on its own with the guid appended, and
                                ' the sequence keeps that id.
                                WriteError(INFO_855.JPVlZq9Kvt(29994) & cubifierId.ToString)
                            Next

                        End If


                    Catch ex As Exception
                        ' Logs this sequence's failure as a string; the inner Finally still closes
                        ' the scope opened for this sequence.
                        WriteError(INFO_855.JPVlZq9Kvt(30096) & ex.ToExceptionString)
                    Finally
                        WriteMethodEnd()
                    End Try


                Next

            Catch ex As Exception
                ' Reached only if enumerating Configuration.Sequences itself fails, because
                ' per-sequence errors are caught inside.
                WriteError(INFO_855.JPVlZq9Kvt(30172) & ex.ToExceptionString)
            Finally

                WriteMethodEnd()

            End Try

        End Sub

        ''' <summary>
        ''' Adds the cubifier modules that are missing to the configuration
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ImportMissingDravarex()

            '
            ' LOOP all module info
            '
            For Each moduleInfo As Developer.Core.Runtime.Loader.ModuleInfo In Me._moduleLoader.CubifierInfoCollection(False)
                '
                ' Loop on all module but seperator
                '
                If String.Equals(moduleInfo.NameOfType, INFO_855.JPVlZq9Kvt(30250)) Then
                    ' Entries with this NameOfType never get a sequence.
                    Continue For
                End If

                '
                ' Flag if a guid was imported
                '
                Dim isImported As Boolean = False

                '
                ' Loop on each config
                '
                Dim moduleGuid As Guid
                ' Linear search: with m module infos and s sequences this costs up to m×s guid
                ' comparisons.
                For Each sequence As Developer.Core.Runtime.Exchange.DravaRexequence In Me.Configuration.Sequences

                    '
                    ' Check guid and set module guid in
                    ' sequence if module guid is found.
                    '
                    moduleGuid = sequence.ModuleGuid

                    ' A match is a sequence whose ModuleGuid equals the module's TypeGuid; the
                    ' first match ends the search.
                    If moduleGuid.Equals(moduleInfo.TypeGuid) Then
                        isImported = True
                        Exit For
                    End If

                Next

                '
                ' Add module to list if found
                '
                If (isImported = False) Then

                    '
                    ' Create and add info
                    '
                    Dim newSequence As New Developer.Core.Runtime.Exchange.DravaRexequence(Guid.NewGuid())

                    ' The new sequence gets a fresh Guid from Guid.NewGuid, and its ModuleGuid
                    ' points at the module, so the next run finds this module as imported.
                    newSequence.ModuleGuid = moduleInfo.TypeGuid
                    newSequence.Author = moduleInfo.Author
                    newSequence.Revision = moduleInfo.Revision
                    newSequence.Copyright = moduleInfo.Copyright
                    ' The display name is built from the module's author and revision through the
                    ' format string.
                    newSequence.NameOfType = String.Format(INFO_855.JPVlZq9Kvt(30282), moduleInfo.Author, moduleInfo.Revision)

                    '
                    ' Add info to configuration
                    '
                    Me.Configuration.Sequences.Add(newSequence, False)
                End If

            Next

        End Sub

        ''' <summary>
        ''' For each workspace module, checks that every canvas and palette panel in its layout
        ''' refers to a workspace the loader knows. Only logs; loads and changes nothing.
        ''' </summary>
        Private Sub LoadWorkspaceModules()
            WriteMethodBegin(INFO_855.JPVlZq9Kvt(30302))
            Try

                For Each moduleInfo As Developer.Desktop.Loader.ModuleInfo In _moduleLoader.WorkspaceInfoCollection(False)
                    ' Logs the module's author and type guid with the same format as
                    ' UpdateDravaRexequences.
                    WriteMethodBegin(String.Format(INFO_855.JPVlZq9Kvt(29838), moduleInfo.Author, moduleInfo.TypeGuid))
                    Try

                        '
                        ' Check the workspace is found and get it up layout asset or costume from addin
                        '
                        Dim workspaceModule As Developer.Desktop.Workspace.IWorkspaceModule = DirectCast(Me._moduleLoader.WorkspaceModule(moduleInfo.TypeGuid), Developer.Desktop.Workspace.IWorkspaceModule)
                        ' A module without a layout is skipped; none of its panels is checked.
                        If workspaceModule.Layout Is Nothing Then
                            WriteError(INFO_855.JPVlZq9Kvt(30348))
                            ' Continue For inside Try still runs the Finally, so this module's log
                            ' scope is closed before the next iteration.
                            Continue For

                        End If

                        '
                        ' Allow Canvas panels on simple and complex layout
                        '
                        If TypeOf (workspaceModule.Layout) Is Developer.Desktop.Workspace.SimpleWorkspaceLayout Then
                            Dim simpleLayout As Developer.Desktop.Workspace.SimpleWorkspaceLayout = DirectCast(workspaceModule.Layout, Developer.Desktop.Workspace.SimpleWorkspaceLayout)
                            ' A simple layout has one canvas panel, which is checked as canvas and
                            ' visible.
                            Me.VerifyPanelModule(simpleLayout.CanvasPanelGuid, True, True)

                        ElseIf TypeOf (workspaceModule.Layout) Is Developer.Desktop.Workspace.ComplexWorkspaceLayout Then
                            Dim complexLayout As Developer.Desktop.Workspace.ComplexWorkspaceLayout = DirectCast(workspaceModule.Layout, Developer.Desktop.Workspace.ComplexWorkspaceLayout)
                            ' A complex layout needs at least one canvas panel; otherwise the
                            ' module is skipped, palette panels included.
                            If complexLayout.CanvasPanels.Count = 0 Then
                                WriteError(INFO_855.JPVlZq9Kvt(30406))
                                Continue For
                            End If

                            '
                            ' Assume that first is visible by default
                            '
                            Dim isVisible As Boolean = True
                            For Each canvasPanel As Developer.Desktop.Workspace.WorkspaceCanvasPanel In complexLayout.CanvasPanels

                                ' Only the first canvas panel is checked as visible. For three
                                ' panels the flags go True, False, False, which changes the error
                                ' chosen for an empty guid.
                                Me.VerifyPanelModule(canvasPanel.ModuleGuid, True, isVisible)
                                isVisible = False

                            Next
                        Else
                            ' An unknown layout type is logged, but its palette panels are still
                            ' checked below.
                            WriteError(INFO_855.JPVlZq9Kvt(30484))
                        End If

                        ' The cast throws for a layout that does not derive from
                        ' WorkspaceLayoutBase, and the per-module Catch logs it.
                        For Each palettePanel As Developer.Desktop.Workspace.WorkspacePalettePanel In DirectCast(workspaceModule.Layout, Developer.Desktop.Workspace.WorkspaceLayoutBase).AreaPanels
                            Me.VerifyPanelModule(palettePanel.ModuleGuid, False, False)
                        Next

                    Catch ex As Exception
                        ' The error is logged and the loop goes on to the next workspace module.
                        WriteError(INFO_855.JPVlZq9Kvt(30546), ex)
                    Finally
                        WriteMethodEnd()
                    End Try
                Next

            Catch ex As Exception
                WriteError(INFO_855.JPVlZq9Kvt(30602), ex)
            Finally
                WriteMethodEnd()
            End Try

        End Sub

        ''' <summary>
        ''' Reports through WriteError only: an empty guid or a guid the loader does not know as a
        ''' workspace. It returns nothing, so callers go on either way.
        ''' </summary>
        Private Sub VerifyPanelModule(ByVal moduleGuid As Guid, ByVal isCanvas As Boolean, ByVal isVisible As Boolean)

            '
            ' Verify 
            '
            If moduleGuid = Guid.Empty Then
                ' For an empty guid the message is picked by priority: visible first, then canvas,
                ' then palette. A visible canvas gets the same message as a complex layout with no
                ' canvas panels.
                If isVisible Then
                    WriteError(INFO_855.JPVlZq9Kvt(30406))
                ElseIf isCanvas Then
                    WriteError(INFO_855.JPVlZq9Kvt(30660))
                Else
                    WriteError(INFO_855.JPVlZq9Kvt(30728))
                End If
                Return

            ElseIf Not Me._moduleLoader.WorkspaceExists(moduleGuid) Then
                ' For an unknown guid visibility plays no part; only canvas versus palette chooses
                ' the message, and the guid is appended.
                If isCanvas Then
                    WriteError(INFO_855.JPVlZq9Kvt(30798) & moduleGuid.ToString)
                Else
                    WriteError(INFO_855.JPVlZq9Kvt(30958) & moduleGuid.ToString)
                End If
            End If

        End Sub

#End Region

    End Class

End Namespace
