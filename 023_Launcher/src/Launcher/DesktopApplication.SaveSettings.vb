' Saves the desktop application's state to its settings store at shutdown and provides startup
' helpers for window placement, display units, sequence layer GUIDs and temporary cube file
' cleanup. SaveApplicationSettings fills AppSettings and its IFC and news child nodes, writes the
' XML settings file, and in developer mode then borrows or releases a network license. It ends by
' closing the command engine and disposing the core application. Unhandled exceptions raised
' through the application framework go to ReportUnhandledException.
Imports System.IO
Imports App.Localization
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports ResourceStrings
Imports CoreApplication = Belritro.Simplebim.Developer.Core.Application
Imports CoreBroker = Belritro.Simplebim.Editor.Core.Common.Broker
Imports CoreSettings = Belritro.Simplebim.Editor.Core.Common.Settings
Imports DesktopBroker = Belritro.Simplebim.Editor.Desktop.Common.Broker
Imports DesktopSettings = Belritro.Simplebim.Editor.Desktop.Common.Settings

Namespace Launcher
Partial Friend Class DesktopApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

#Region " My.Application Events "

    ''' <summary>
    ''' Settings are written only when GetHasStartupClose returns False, and every value is set
    ''' before WriteXmlSettings runs at the end of that block. License handling and teardown run in
    ''' both cases, and teardown comes last because the license checks still read
    ''' GetMainFrame().Configuration.
    ''' </summary>
    Private Sub SaveApplicationSettings()
        Dim values As List(Of String)
        Dim ifcNode As SettingsNode
        Dim newsNode As SettingsNode
        Dim newsItemsNode As SettingsNode

        If Not GetHasStartupClose() Then
            AppSettings.SetOrAddValue(StringTable.GetString(4064), False)
            DesktopSettings.PersistFormPosition(GetMainFrame(), AppSettings)

            ' Each MRU entry is stored as its DataValue text, in the order GetCubeMruList returns
            ' them.
            values = New List(Of String)
            For Each mruItem As RibbonListItem In GetMainFrame().GetCubeMruList()
                values.Add(mruItem.DataValue.ToString())
            Next

            AppSettings.SetOrAddValue(StringTable.GetString(6282), values)
            AppSettings.SetOrAddValue(StringTable.GetString(5556), StringTable.GetString(5574), DesktopSettings.ModelViewOrder)
            AppSettings.SetOrAddValue(StringTable.GetString(5556), StringTable.GetString(5600), DesktopSettings.HiddenModelViews)
            SetOrAddNodeValue(AppSettings, StringTable.GetString(4786), GetMainFrame().Configuration.DravaRexequences.DefaultDravaRexequence.SequenceGuid.ToString())
            AppSettings.SetOrAddValue(StringTable.GetString(6328), AppName)
            AppSettings.SetOrAddValue(StringTable.GetString(6354), _lastProjectPath)

            ' With no default template the key is removed instead of written, so a template key
            ' saved in an earlier session does not survive.
            If TemplateEngine.DefaultTemplate Is Nothing Then
                AppSettings.RemoveValue(StringTable.GetString(5556), StringTable.GetString(6084))
            Else
                AppSettings.SetOrAddValue(StringTable.GetString(5556), StringTable.GetString(6084), TemplateEngine.DefaultTemplate.Key)
            End If

            AppSettings.SetOrAddValue(StringTable.GetString(6114), TemplateEngine.UserTemplateFolder)
            AppSettings.SetOrAddValue(StringTable.GetString(5556), CStr(GetResourceString(6246)), DesktopSettings.SelectAddonsAtStartup)
            AppSettings.SetOrAddValue(StringTable.GetString(1396), _defaultLanguage)

            ' GetOrAdd reuses an existing node, but its Location is set again on every save.
            ifcNode = AppSettings.Nodes.GetOrAdd(CStr(GetResourceString(4344)))
            ifcNode.Location = FormatStringWithOneArg(StringTable.GetString(6394), GetResourceString(1330))

            values = New List(Of String)
            For Each sequenceItem As RibbonListItem In GetMainFrame().GetDravaRexequenceMruList(StringTable.GetString(4192))
                values.Add(sequenceItem.DataValue.ToString())
            Next

            ifcNode.SetOrAddValue(StringTable.GetString(6412), StringTable.GetString(6282), values)

            ' When export options are not persisted, nothing in this section is written or
            ' removed, so values stored by an earlier save stay in the node.
            If CoreSettings.PersistIfcExportOptions Then
                ifcNode.SetOrAddValue(StringTable.GetString(5374), StringTable.GetString(5424), CoreSettings.ShowSettingsAtIfcExport)

                values = New List(Of String)
                For Each exportOption As String In CoreSettings.IncludedIfcExportOptions
                    values.Add(exportOption)
                Next

                ifcNode.SetOrAddValue(StringTable.GetString(5374), StringTable.GetString(5390), values)

                ' When the file mark equals this table string, the stored mark is removed rather
                ' than saved.
                If CoreSettings.IfcFileMark = StringTable.GetString(5080) Then
                    ifcNode.RemoveValue(StringTable.GetString(5374), StringTable.GetString(5452))
                Else
                    ifcNode.SetOrAddValue(CStr(GetResourceString(5374)), StringTable.GetString(5452), CoreSettings.IfcFileMark)
                End If
            End If

            ' Same pattern as the export block, but the show-settings flag comes from
            ' GetShowSettingsAtIfcMerge rather than CoreSettings.
            If CoreSettings.PersistIfcMergeOptions Then
                ifcNode.SetOrAddValue(StringTable.GetString(5490), StringTable.GetString(5424), GetShowSettingsAtIfcMerge())

                values = New List(Of String)
                For Each mergeOption As String In CoreSettings.IncludedIfcMergeOptions
                    values.Add(mergeOption)
                Next

                ifcNode.SetOrAddValue(StringTable.GetString(5490), StringTable.GetString(5390), values)
            End If

            newsNode = AppSettings.Nodes.GetOrAdd(StringTable.GetString(5630))
            newsNode.Location = String.Format(StringTable.GetString(6428), StringTable.GetString(1330))
            newsNode.SetOrAddValue(StringTable.GetString(5642), DesktopSettings.LatestNewsId)

            ' When News is Nothing, the stored items node is left unchanged. Otherwise it is
            ' cleared and rebuilt, so items that are gone are dropped from the file.
            If DesktopSettings.News IsNot Nothing Then
                newsItemsNode = newsNode.GetOrAddNode(StringTable.GetString(5670))
                newsItemsNode.Nodes.Clear()

                For Each news As NewsItem In DesktopSettings.News
                    ' Closed items are skipped after the clear, so they disappear from the saved
                    ' list.
                    If news.IsClosed Then Continue For
                    ' Item nodes are keyed by ID, so two items with the same ID share one node and
                    ' the later one's values overwrite the earlier one's.
                    Dim itemNode As SettingsNode = newsItemsNode.GetOrAddNode(news.ID.ToString())
                    SetOrAddNodeValue(itemNode, StringTable.GetString(5692), news.Caption)
                    itemNode.SetOrAddTextValue(StringTable.GetString(5710), news.Body)
                    itemNode.SetOrAddValue(StringTable.GetString(5722), GetNewsItemUrgency(news).ToString())
                    SetOrAddNodeValue(itemNode, GetResourceString(5752), news.Created.ToString(StringTable.GetString(5808)))
                Next
            End If

            ' This node is removed before the file is written, so it is never saved.
            CoreApplication.Settings.RemoveNode(StringTable.GetString(6448))

            If Not String.IsNullOrEmpty(_appDataPath) Then
                CoreApplication.ReportToFile(String.Empty)
            End If

            WriteXmlSettings(CoreBroker.ApplicationSettingsPath(True, Nothing), CoreBroker.ApplicationSettingsFileName, CoreBroker.ApplicationSettingsFileExtension)
        End If

        ' If the configuration marks the license as borrowed but this session has not borrowed it,
        ' it is borrowed now. Otherwise, when another instance is running and settings were not
        ' loaded, the license is released. Each failure shows a warning whose format receives a
        ' newline as argument 0 and the returned message as argument 1.
        If _isDeveloperMode Then
            If GetMainFrame().Configuration.LicenseInfo.NetworkLicenseIsBorrowed Then
                If Not _isNetworkLicenseBorrowed Then
                    Dim message As String = String.Empty
                    If Not BorrowNetworkLicense(message) Then
                        Messages.ShowWarning(LocalizedResources.StringResource03(), String.Format(LocalizedResources.StringResource04(), Environment.NewLine, message), DesktopBroker.Frame)
                    End If
                End If
            ElseIf IsOtherInstanceRunning() AndAlso Not _isSettingsLoaded Then
                Dim releaseMessage As String = String.Empty
                If Not ReleaseNetworkLicense(releaseMessage) Then
                    Messages.ShowWarning(CStr(GetBrokerPrimaryItem()), String.Format(CStr(GetBrokerSecondaryItem()), Environment.NewLine, releaseMessage), DesktopBroker.Frame)
                End If
            End If
        End If

        ' Teardown order is command engine, then license validator reference, then core
        ' application.
        CommandEngine.Create().Close()
        _licenseValidator = Nothing
        CoreApplication.Create().Dispose()
    End Sub

    ''' <summary>
    ''' Appends a fixed series of GUIDs to the sequence's existing Layers collection without
    ''' clearing it first. The optional GUID goes third only when includeOptional is True. New Guid
    ''' throws FormatException for any table string that is not in GUID format.
    ''' </summary>
    Private Sub CollectSequenceGuids(sequence As DravaRexequence,
                                     includeOptional As Boolean)

        Dim layers As Belritro.Simplebim.Developer.Core.GuidCollection

        layers = sequence.Layers

        layers.Add(New Guid(StringTable.GetString(6470)))
        layers.Add(New Guid(StringTable.GetString(6546)))
        If includeOptional Then
            layers.Add(New Guid(CStr(GetResourceString(6622))))
        End If
        layers.Add(New Guid(StringTable.GetString(6698)))
        layers.Add(New Guid(StringTable.GetString(6774)))
        layers.Add(New Guid(StringTable.GetString(6850)))
    End Sub

    ''' <summary>
    ''' All three user units are built from DimensionalUnitName.Millimetre, and the previous values
    ''' are replaced.
    ''' </summary>
    Private Sub ApplyUserUnits()
        GetMainFrame().Configuration.UserUnits.LenghtUnit = New LengthUnit(DimensionalUnitName.Millimetre)

        GetMainFrame().Configuration.UserUnits.AreaUnit = New AreaUnit(DimensionalUnitName.Millimetre)

        GetMainFrame().Configuration.UserUnits.VolumeUnit = New VolumeUnit(DimensionalUnitName.Millimetre)
    End Sub

    ''' <summary>
    ''' Normally the saved form position is restored. When a startup close is pending, the frame is
    ''' instead centered at 500 by 500 and flagged to minimize at startup.
    ''' </summary>
    Private Sub ApplyStartupWindowState()
        If Not CoreSettings.HasStartupClose Then
            DesktopSettings.RestoreFormPosition(GetMainFrame(), AppSettings)
        Else
            GetMainFrame().StartPosition = FormStartPosition.CenterScreen
            GetMainFrame().Width = 500
            GetMainFrame().Height = 500
            GetMainFrame().Configuration.MinimizeAtStartup = True
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this closes no processes. When no other visible instance of the same
    ''' executable is running, it deletes files with one extension from the cube temp folder.
    ''' </summary>
    Private Sub CloseOtherInstances()
        Dim isOnlyInstance As Boolean

        isOnlyInstance = True

        Dim currentProcess As Process = Process.GetCurrentProcess()

        ' A process whose name matches this table string returns at once, so it never deletes
        ' anything.
        If currentProcess.ProcessName = StringTable.GetString(6926) Then
            Return
        End If

        Dim runningProcess As Process
        For Each runningProcess In DirectCast(GetRunningProcesses(), Process())
            If runningProcess.Id <> currentProcess.Id Then
                ' Only processes with a nonzero main window handle count as other instances, so a
                ' running copy with no window does not stop the cleanup.
                If 0 <> runningProcess.MainWindowHandle.ToInt32() AndAlso runningProcess.ProcessName = currentProcess.ProcessName Then
                    isOnlyInstance = False
                    Exit For
                End If
            End If
        Next

        If isOnlyInstance Then
            Dim di As DirectoryInfo = New DirectoryInfo(CStr(GetCubeTempFolder(False)))
            If di.Exists Then
                Dim fis() As FileInfo = di.GetFiles
                Dim fi As FileInfo
                For Each fi In fis
                    If CStr(GetFileExtension(fi)) = StringTable.GetString(6948) Then
                        ' A failed delete, such as a locked file, is ignored, and the loop moves
                        ' on to the remaining files.
                        Try
                            fi.Delete()
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "Diagnostic Events"
    ''' <summary>
    ''' Handles the framework's UnhandledException event and passes the exception to
    ''' ReportUnhandledException.
    ''' </summary>
    Private Sub OnUnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        ReportUnhandledException(e.Exception)
    End Sub

#End Region

End Class
End Namespace
