' Runs the frame's startup checks. These show a notice for a developer licence, check the
' workspace's cubifier sequences against the module loader and add a sequence for each cubifier
' that lacks one. They also open each workspace module's canvases and palettes and report module
' GUIDs that are empty or unknown. Problems are recorded through ReportError inside nested report
' groups instead of being thrown. Every StartReportGroup is paired with an EndReportGroup in a
' Finally block, so the groups stay balanced even when an item fails.
Imports Belritro.simplebim.Developer.Core.Licensing
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports DataCube = Belritro.simplebim.Developer.Core.DataCube
Imports DesktopLoader = Belritro.simplebim.Developer.Desktop.Loader
Imports RuntimeLoader = Belritro.simplebim.Developer.Core.Runtime.Loader

' Members of DockFrame.Closing that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

    Private Sub CheckLicenseType(ByVal sender As Object, ByVal e As EventArgs)

        ' The timer is stopped first, so it does not fire this handler again.
        timePollingTimer.Stop()

        If CurrentLicense.LicenseType = LicenseType.Developer Then
            Msg(ResourceStrings.StringTable.GetString(18600), DeveloperMessage, Me)
        End If
    End Sub

    Private Sub ProcessSequences()

        StartReportGroup(ResourceStrings.StringTable.GetString(18638))

        Try

            ' Each sequence gets its own report group and Try block, so one failing sequence is
            ' reported and the loop moves on to the next.
            For Each LI As DravaRexequence In Workspace.DravaRexequences
                StartReportGroup(String.Format(ResourceStrings.StringTable.GetString(18700), LI.CubifierName, LI.SequenceGUID))

                Try

                    If _moduleLoader.CubifierInfoExists(LI.CubeGUID) Then

                        ' Name, description and image are copied from the module info only when
                        ' the sequence has none, so values the sequence already carries are kept.
                        Dim info As RuntimeLoader.ModuleInfo = CType(_moduleLoader.GetCubifierInfoByGuid(LI.CubeGUID), RuntimeLoader.ModuleInfo)

                        '   Add default cubifier name.
                        If String.IsNullOrEmpty(LI.CubifierName) Then LI.CubifierName = info.ModuleName

                        '   Add default cubifier description.
                        If String.IsNullOrEmpty(LI.Description) Then LI.Description = info.Description

                        '   Add default cubifier image.
                        If LI.Image Is Nothing Then LI.Image = info.Image

                        '   Check mapping instructions
                        For Each MI As Guid In LI.MappingInstructionGUIDs
                            ' Each mapping instruction GUID the loader does not know is reported
                            ' as a separate error, with the GUID appended to the message.
                            If Not _moduleLoader.MappingInstructionExists(MI) Then

                                ReportError(ResourceStrings.StringTable.GetString(18856) & MI.ToString)
                            End If
                        Next

                    Else
                        ' A sequence whose cubifier GUID the loader does not know is only
                        ' reported. Its mapping instructions are not checked.
                        ReportError(ResourceStrings.StringTable.GetString(18748) & LI.CubeGUID.ToString)

                    End If
                Catch ex As Exception
                    ReportError(ResourceStrings.StringTable.GetString(18958) & ex.Message)
                Finally
                    EndReportGroup()
                End Try
            Next
        Catch ex As Exception
            ' This catches failures outside any single sequence, such as enumerating the sequence
            ' collection itself.
            ReportError(ResourceStrings.StringTable.GetString(19034) & ex.Message)
        Finally
            EndReportGroup()
        End Try

    End Sub

    Private Sub AddMissingSequences()

        ' Only cubifier modules whose configuration lacks the given resource string are
        ' considered. Each one is searched for linearly among the existing sequences by CubeGUID.
        ' For example, if cubifiers A and B qualify and the workspace already has a sequence for
        ' A, one new sequence is added, for B.
        For Each info As RuntimeLoader.ModuleInfo In CType(_moduleLoader, RuntimeLoader.ModuleLoader).CubifierInfoCollection(False)

            If Not info.Configuration.Contains(ResourceStrings.StringTable.GetString(19112)) Then

                Dim found As Boolean = False
                Dim cubifierGuid As Guid
                For Each existingSequence As DravaRexequence In Workspace.DravaRexequences

                    cubifierGuid = existingSequence.CubeGUID
                    If cubifierGuid.Equals(info.ModuleGuid) Then
                        found = True
                        Exit For
                    End If

                Next


                If Not found Then

                    '   Add the DravaRexequence
                    Dim newSequence As New DravaRexequence(Guid.NewGuid())
                    ' The new sequence gets a fresh GUID of its own, while CubeGUID links it to
                    ' the module. Its tooltip is built from the module name and description.
                    newSequence.CubeGUID = info.ModuleGuid
                    newSequence.CubifierName = info.ModuleName
                    newSequence.Description = info.Description
                    newSequence.Image = info.Image
                    newSequence.ToolTip = String.Format(ResourceStrings.StringTable.GetString(19144), info.ModuleName, info.Description)

                    Workspace.DravaRexequences.Add(newSequence, False)
                End If
            End If
        Next
    End Sub

    Private Sub LoadWorkspaces()

        StartReportGroup(ResourceStrings.StringTable.GetString(19164))

        Try
            For Each info As DesktopLoader.ModuleInfo In _moduleLoader.WorkspaceInfoCollection(False)

                StartReportGroup(String.Format(ResourceStrings.StringTable.GetString(19210), info.ModuleName, info.ModuleGuid))

                Try
                    Dim workspaceModule As IWorkspaceModule = CType(_moduleLoader.GetWorkspaceByGuid(info.ModuleGuid), IWorkspaceModule)
                    ' Continue For inside the Try still runs the Finally block, so the report
                    ' group opened for this module is closed.
                    If workspaceModule.Layout Is Nothing Then
                        ReportError(ResourceStrings.StringTable.GetString(19258))
                        Continue For
                    End If
                    ' A simple layout opens its single canvas as the active one. A complex layout
                    ' opens its canvases in order, and only the first is marked active. For
                    ' example, three panels are shown with isFirst set to True, False and False.
                    If (TypeOf workspaceModule.Layout Is SimpleWorkspaceLayout) Then
                        Dim simpleLayout As SimpleWorkspaceLayout = CType(workspaceModule.Layout, SimpleWorkspaceLayout)

                        ShowWorkspace(simpleLayout.CanvasGuid, True, True)

                    ElseIf (TypeOf workspaceModule.Layout Is ComplexWorkspaceLayout) Then

                        Dim complexLayout As ComplexWorkspaceLayout = CType(workspaceModule.Layout, ComplexWorkspaceLayout)


                        If complexLayout.CanvasPanels.Count = 0 Then
                            ReportError(ResourceStrings.StringTable.GetString(19316))
                        Else
                            Dim isFirst As Boolean = True
                            For Each canvasPanel As WorkspaceCanvasPanel In complexLayout.CanvasPanels
                                ShowWorkspace(canvasPanel.CanvasGuid, True, isFirst)
                                isFirst = False
                            Next
                        End If
                    Else
                        ReportError(ResourceStrings.StringTable.GetString(19394))
                    End If

                    '   Setup Palette
                    For Each palettePanel As WorkspacePalettePanel In CType(workspaceModule.Layout, WorkspaceLayoutBase).Panels
                        ShowWorkspace(palettePanel.PaletteGuid, False, False)
                    Next

                Catch ex As Exception
                    ReportError(ResourceStrings.StringTable.GetString(19456), ex)
                Finally
                    EndReportGroup()
                End Try

            Next
        Catch ex As Exception
            ReportError(ResourceStrings.StringTable.GetString(19512), ex)
        Finally
            EndReportGroup()
        End Try
    End Sub

    Private Sub CheckModuleAvailability(moduleGuid As Guid,
               isCanvas As Boolean,
               isActive As Boolean)

        ' An empty GUID is reported with one of three messages. The active case takes priority
        ' over the canvas case, and the palette case comes last.
        If moduleGuid = Guid.Empty Then

            If isActive Then
                ReportError(ResourceStrings.StringTable.GetString(19570))
            ElseIf isCanvas Then
                ReportError(ResourceStrings.StringTable.GetString(19648))
            Else
                ReportError(ResourceStrings.StringTable.GetString(19716))
            End If

        ElseIf Not _moduleLoader.ModuleInfoExists(moduleGuid) Then

            If isCanvas Then
                ReportError(ResourceStrings.StringTable.GetString(19786) & moduleGuid.ToString)
            Else
                ReportError(ResourceStrings.StringTable.GetString(19946) & moduleGuid.ToString)
            End If
        End If

    End Sub

End Class
End Namespace
