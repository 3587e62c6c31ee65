' Applies a batch of key/value messages from a single-model player to the 3D palette. Each
' metadata item's key picks one action, for example switching the zoom selection mode, syncing
' configuration flags, rebuilding buckets, placing the camera from a colon-separated string,
' applying a selection transform and colour, or changing the viewport count and rewriting the
' layout configuration. Items run in list order, so a later item sees any state an earlier item
' set. The batch runs with _isApplyingNotification set to True. The engine is refreshed once at
' the end, unless a "ShowModel" or "SetCamera2" item turned that refresh off.
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.TypeLib
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.Interfaces
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double.Geometry
Imports Infragistics.Win.FormattedLinkLabel

' Members of palette3DBase.NotificationFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' A key that matches none of the branches is skipped without error, and processing moves
        ''' on to the next item.
        ''' </summary>
        Private Sub singleModelPlayer_OnNotification(ByVal sender As SingleModelPlayer, ByVal e As MessageEventArgs)
            ' Only the "ShowModel" and "SetCamera2" items clear this flag. Once cleared, it
            ' suppresses the final Engine3D.Refresh for the whole batch, whatever the other items
            ' in the batch asked for.
            Dim ShowModel As Boolean = True
            ' Before the model is ready the whole batch is dropped. _isApplyingNotification is not touched and
            ' there is no refresh.
            If Not ModelReady Then Exit Sub
            Dim metaCollection As MetadataCollection = e.Metadata
            ' _isApplyingNotification stays True while the batch runs. Every early Exit Sub below sets it back
            ' to False first.
            _isApplyingNotification = True
            For Each metaItem In metaCollection.Items
                ' "Revert To Normal" turns Ear off but leaves EarSelection at its last value. Each
                ' of the other three values turns Ear on and picks a mode. Any other value changes
                ' nothing.
                If metaItem.Key = "ZoomSelection" Then
                    If metaItem.Value = "Revert To Normal" Then
                        Ear = False
                    ElseIf metaItem.Value = "Find Selected Objects in Viewer" Then
                        Ear = True
                        EarSelection = SelectionMode.SELECTOBJECTS
                    ElseIf metaItem.Value = "Isolate Selected Objects in Viewer" Then
                        Ear = True
                        EarSelection = SelectionMode.ISOLATEOBJECTS
                    ElseIf metaItem.Value = "Reveal Selected Objects in Viewer" Then
                        Ear = True
                        EarSelection = SelectionMode.REVEALOBJECTS
                    End If
                ElseIf metaItem.Key = "HideFTSelection" Then
                    ' Any value other than exactly "True" sets the flag to False, including an
                    ' empty value or "true" in lower case.
                    If metaItem.Value = "True" Then
                        ConfigurationObject.HideFTSelection = True
                    Else
                        ConfigurationObject.HideFTSelection = False
                    End If
                ElseIf metaItem.Key = "SaveWorkingSet" Then
                    ' SaveWorkingSet can only be changed through a toggle, so the current flag is
                    ' compared first. The toggle is called only when the flag differs from the
                    ' request. For example, "True" with the flag already True makes no call, which
                    ' keeps the toggle from switching it off.
                    If metaItem.Value = "True" Then
                        If ConfigurationObject.SaveWorkingSet = False Then
                            ModuleConfiguration.ToggleConfigurationValue("SaveWorkingSet")
                        End If
                    Else
                        If ConfigurationObject.SaveWorkingSet = True Then
                            ModuleConfiguration.ToggleConfigurationValue("SaveWorkingSet")
                        End If
                    End If
                ElseIf metaItem.Key = "SaveViews" Then
                    ' Same compare-then-toggle rule as SaveWorkingSet, applied to SaveViews.
                    If metaItem.Value = "True" Then
                        If ConfigurationObject.SaveViews = False Then
                            ModuleConfiguration.ToggleConfigurationValue("SaveViews")
                        End If
                    Else
                        If ConfigurationObject.SaveViews = True Then
                            ModuleConfiguration.ToggleConfigurationValue("SaveViews")
                        End If
                    End If
                ElseIf metaItem.Key = "ReuseBuckets" Then
                    _viewportBucketManager.ReuseBuckets(Engine3D, True)
                ElseIf metaItem.Key = "SetClearColor" Then
                    ' "SetClearColor" reaches the same ReuseBuckets call as "ReuseBuckets", only
                    ' without the second argument True.
                    _viewportBucketManager.ReuseBuckets(Engine3D)
                ElseIf metaItem.Key = "ReUseBucketSequence" Then
                    _viewportBucketManager.SetBucketSequence(Engine3D)
                ElseIf metaItem.Key = "ReUseSelectedObjectsBuckets" Then
                    _viewportBucketManager.ReuseSelectedObjectsBuckets(Engine3D)
                ElseIf metaItem.Key = "DeleteBuckets" Then
                    ' Colours and transparencies are re-read from the model view before the
                    ' Refresh. "DeleteSubsequentBuckets" runs the same Refresh without this step,
                    ' so it uses whatever values were read last.
                    GetColorsAndTransparencysFromModelView()
                    _viewportBucketManager.Refresh(_bucketType, _showTitles, _showLabels, Engine3D, _titleLabels, _subTitleLabels, _defaultBucketName, _specialBucketTitle, False)
                ElseIf metaItem.Key = "DeleteSubsequentBuckets" Then
                    _viewportBucketManager.Refresh(_bucketType, _showTitles, _showLabels, Engine3D, _titleLabels, _subTitleLabels, _defaultBucketName, _specialBucketTitle, False)
                ElseIf metaItem.Key = "SetCamera" Then
                    TrySetCamera(Engine3D.CurrentCamera)
                ElseIf metaItem.Key = "SetViewer" Then
                    ' The viewer is rebuilt from the rows currently checked in SingleRower. The
                    ' DirectCast throws InvalidCastException if SingleRower is not a
                    ' SingleModelPlayer.
                    SetViewer(DirectCast(SingleRower, SingleModelPlayer), New RowViewCollection(SingleRower.CheckedItems), SelectionChangeType.None)
                ElseIf metaItem.Key = "RefreshFromMV" Then
                    ' "Revert To Normal" maps to False and "True" maps to True. Any other value
                    ' does nothing.
                    If metaItem.Value = "Revert To Normal" Then
                        RefreshFromMV(False)
                    ElseIf metaItem.Value = "True" Then
                        RefreshFromMV(True)
                    End If
                ElseIf metaItem.Key = "ViewerSetClearColor" Then
                    SetViewerClearColor()
                ElseIf metaItem.Key = "redoReuseBuckets" Then
                    SetColorAndTransparencyFromMVToSelectedObjectsBuckets()
                ElseIf metaItem.Key = "redoProximityDetection" Then
                    ProximityDetection()
                ElseIf metaItem.Key = "cloneModels" Then
                    CloneModel()
                ElseIf metaItem.Key = "pickPoints" Then
                    PickPoints()
                ElseIf metaItem.Key = "roamer" Then
                    RoamerAction()
                ElseIf metaItem.Key = "FitWorld" Then
                    ' "FitWorld" fits the view and then sets up the navigation event again.
                    ' "roamerRevert" does only the second step.
                    FitWorld(Engine3D)
                    SetUpNavigationEvent()
                ElseIf metaItem.Key = "roamerRevert" Then
                    SetUpNavigationEvent()
                ElseIf metaItem.Key = "roamerOrthoPerspective" Then
                    RoamerOrthoPerspectiveAction()
                ElseIf metaItem.Key = "SaveSelection" Then
                    ModuleConfiguration.ToggleConfigurationValue("SaveSelection")
                ElseIf metaItem.Key = "FitWorld nt" Then
                ElseIf metaItem.Key = "ShowModel" Then
                    ShowModel = False
                ElseIf metaItem.Key = "SetCamera2" Then
                    ' The value is kept in _setCamera2Value for later use, and a null or empty
                    ' value is stored as String.Empty. Like "ShowModel", this item cancels the
                    ' refresh at the end of the batch.
                    ShowModel = False
                    If Not String.IsNullOrEmpty(metaItem.Value) Then
                        _setCamera2Value = metaItem.Value
                    Else
                        _setCamera2Value = String.Empty
                    End If
                ElseIf metaItem.Key = "SetCamera3" Then
                    ' The camera animation is stopped and the buckets are cleared even when the
                    ' value is empty. The value needs at least ten colon-separated numbers:
                    ' look-at x,y,z, then position x,y,z, then up x,y,z, then radius. For example,
                    ' "0:0:0:10:10:10:0:0:1:5" looks at the origin from (10,10,10) with up (0,0,1)
                    ' and radius 5.
                    Dim sValues() As String = Nothing
                    Viewer.Camera.Animation.Stop()
                    _viewportBucketManager.ClearBuckets(Engine3D)
                    If Not String.IsNullOrEmpty(metaItem.Value) Then
                        sValues = metaItem.Value.Split(CChar(":"))
                        ' Only indexes 0 to 9 are filled, and each is parsed with CDbl in the
                        ' current culture. With fewer than ten fields the loop throws
                        ' IndexOutOfRangeException, and a non-numeric field throws
                        ' InvalidCastException.
                        Dim Values(0 To 11) As Double
                        For i = 0 To 9
                            Values(i) = CDbl(sValues(i))
                        Next

                        Dim LookAt1() As Double = {Values(0), Values(1), Values(2)}
                        Dim Position1() As Double = {Values(3), Values(4), Values(5)}
                        Dim Up1() As Double = {Values(6), Values(7), Values(8)}
                        ' The radius is parsed a second time from the tenth field, so it equals
                        ' Values(9).
                        Dim Radius1 As Double = CDbl(sValues(9))
                        Dim camera As New Camera3D(LookAt1, Position1, Up1, Radius1)
                        TrySetCamera(0, camera)
                    End If
                ElseIf metaItem.Key = "pickPointsStart" Then
                    ' Both pick-point keys forward a trigger to DoNavigationEvent with a zero
                    ' index, no data and empty text.
                    DoNavigationEvent(TriggerType.pickPointsStart, 0, Nothing, String.Empty)
                ElseIf metaItem.Key = "pickPointsEnd" Then
                    DoNavigationEvent(TriggerType.pickPointsEnd, 0, Nothing, String.Empty)
                ElseIf metaItem.Key = "setSelectionTransform" Then
                    ' The value holds 19 colon-separated fields: 16 numbers for the Matrix4, then
                    ' R, G and B as integers. For example,
                    ' "1:0:0:0:0:1:0:0:0:0:1:0:0:0:0:1:255:0:0" gives the identity pattern with an
                    ' opaque red selection colour.
                    Dim MatrixValues() As String = Nothing

                    ' With no engine, the whole batch stops here. The flag is reset, the remaining
                    ' items are skipped and there is no final refresh. "hideSelected",
                    ' "isolateSelected", "clearSelection" and "toggleNavigator" stop the same way.
                    If Engine3D Is Nothing Then
                        _isApplyingNotification = False
                        Exit Sub
                    End If
                    If Not String.IsNullOrEmpty(metaItem.Value) Then
                        MatrixValues = metaItem.Value.Split(CChar(":"))
                        Dim mValues(15) As Double
                        For i = 0 To 15
                            mValues(i) = CDbl(MatrixValues(i))
                        Next
                        Dim R = CInt(MatrixValues(16))
                        Dim G = CInt(MatrixValues(17))
                        Dim B = CInt(MatrixValues(18))
                        ' Color.FromArgb with three arguments gives an opaque colour. It throws
                        ' ArgumentException when any component is outside 0 to 255.
                        Dim selectionColor = Color.FromArgb(R, G, B)
                        SetSelectionTransform(Engine3D, New Matrix4(mValues), selectionColor)
                    End If
                ElseIf metaItem.Key = "hideSelected" Then
                    If Engine3D Is Nothing Then
                        _isApplyingNotification = False
                        Exit Sub
                    End If
                    HideSelected(Engine3D)
                ElseIf metaItem.Key = "isolateSelected" Then
                    If Engine3D Is Nothing Then
                        _isApplyingNotification = False
                        Exit Sub
                    End If
                    Dim MatrixValues() As String = Nothing

                    ' Uses the same 19-field matrix-and-colour format as "setSelectionTransform",
                    ' but passes the result to SelectionIsolateSubModel.
                    If Not String.IsNullOrEmpty(metaItem.Value) Then
                        MatrixValues = metaItem.Value.Split(CChar(":"))
                        Dim mValues(15) As Double
                        For i = 0 To 15
                            mValues(i) = CDbl(MatrixValues(i))
                        Next
                        Dim R = CInt(MatrixValues(16))
                        Dim G = CInt(MatrixValues(17))
                        Dim B = CInt(MatrixValues(18))
                        Dim selectionColor = Color.FromArgb(R, G, B)
                        SelectionIsolateSubModel(Engine3D, New Matrix4(mValues), selectionColor)
                    End If
                ElseIf metaItem.Key = "clearSelection" Then
                    If Engine3D Is Nothing Then
                        _isApplyingNotification = False
                        Exit Sub
                    End If
                    ClearSelectionTransformation(Engine3D)
                ElseIf metaItem.Key = "toggleNavigator" Then
                    If Engine3D Is Nothing Then
                        _isApplyingNotification = False
                        Exit Sub
                    End If
                    ToggleNavigatorControl(Engine3D)
                ElseIf metaItem.Key = "setNumberOfViewPorts" Then
                    Dim _newNumberOfViewports As String = String.Empty
                    Try
                        ' CInt rounds a fractional value and throws on text that is not a number.
                        ' That exception is caught by the outer Catch, which reports the error,
                        ' and the loop then continues with the next item.
                        Dim value As Integer = CInt(metaItem.Value)
                        If value <> _numberOfViewports Then
                            ' Only counts of 1, 2, 3, 4, 9 and 10 are acted on. Any other count,
                            ' or the current count, is ignored without a message.
                            Select Case value
                                Case 1, 2, 3, 4, 9, 10
                                    ' Confirmation is asked only when the count goes down to a
                                    ' value above 1. For example, going from 4 to 2 asks, while
                                    ' going from 4 to 1 or from 2 to 4 does not. Answering No
                                    ' abandons the rest of the batch and the final refresh.
                                    If value > 1 AndAlso value < _numberOfViewports AndAlso ShowQuestion(My.Resources.ChangingConfiguration, My.Resources.simpleBIMTools, ParentForm) = DialogResult.No Then
                                        _isApplyingNotification = False
                                        Exit Sub
                                    End If

                                    ' The previous cursor is put back in the Finally block, so the
                                    ' wait cursor is cleared even when the reconfiguration throws.
                                    Dim CursorTmp = Cursor.Current
                                    Try
                                        Cursor.Current = Cursors.WaitCursor
                                        ' The clipping plane state is turned off and saved before
                                        ' the viewport count changes.
                                        TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations(False)

                                        ' The new count is written to both fields before the
                                        ' configuration is rewritten. If ReUsePalette later fails,
                                        ' the fields keep the new count.
                                        _numberOfViewports = value
                                        i7fJEbfyxY = _numberOfViewports

                                        fCbJDG02s6 = 0

                                        'Save new ViewPort values in Configuration
                                        'and refresh ViewPort on screen(Reinitialize VP for current model)
                                        If value = 1 Then
                                            'Single VP
                                            Configuration.Remove("SplitLayout")
                                            Configuration.Add("ViewportLayout", "SingleWindow")
                                            ' The single-window branch stores the count as a
                                            ' string, while the multi-window branch passes the
                                            ' Integer.
                                            Configuration.Add("activeWindowAt", value.ToString)
                                            Configuration.Remove("specificViewportLayout")
                                            Configuration.Add("window", "model")
                                            Configuration.Remove("MultiLayout")
                                        Else

                                            'Multiple VP
                                            If Configuration.Contains("MultiLayout") Then Configuration.Remove("MultiLayout")
                                            If Configuration.Contains("specificViewportLayout") Then Configuration.Remove("specificViewportLayout")

                                            Configuration.Remove("SplitLayout")
                                            Configuration.Add("ViewportLayout", "WindowSplitType")
                                            Configuration.Add("activeWindowAt", value)
                                            Configuration.Remove("viewportLayouts")
                                            Configuration.Remove("activeWindow")

                                            'Set Layouts
                                            Dim layouts As String = Nothing
                                            ' This branch only sees counts of 2, 3, 4, 9 or 10, so
                                            ' the first block always runs and layouts is never
                                            ' empty. For a count of 2 the list is
                                            ' "viewportSplit0;viewportSplit3". A count of 4 adds
                                            ' viewportSplit4 and viewportSplit5. A count of 9 adds
                                            ' splits 6, 7, 8, 10 and 12, and a count of 10 also
                                            ' adds viewportSplit15.
                                            If value >= 2 Then
                                                layouts = "viewportSplit0"
                                                layouts &= ";"
                                                layouts &= "viewportSplit3"
                                            End If
                                            If value >= 3 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit4"
                                            End If
                                            If value >= 4 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit5"
                                            End If
                                            If value >= 5 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit6"
                                            End If
                                            If value >= 6 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit7"
                                            End If
                                            If value >= 7 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit8"
                                            End If
                                            If value >= 8 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit10"
                                            End If
                                            If value >= 9 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit12"
                                            End If
                                            If value >= 10 Then
                                                layouts &= ";"
                                                layouts &= "viewportSplit15"
                                            End If
                                            If Not String.IsNullOrEmpty(layouts) Then Configuration.Add("ViewportSplitLayout", layouts)

                                            ' The enabled configuration list and "windows" entry
                                            ' are cleared, so per-window settings from the
                                            ' previous layout do not carry over.
                                            ConfigurationObject.EnableConfigurationList.Clear()
                                            Configuration.Remove("windows")
                                            Configuration.Add("window", "model")
                                        End If

                                        ' The palette is rebuilt from the rewritten configuration.
                                        ' A failure here is reported by the inner Catch, which
                                        ' also resets the buttons.
                                        ReUsePalette()
                                    Catch ex As Exception
                                        printMessage("Cannot change configuration", "Details: " & ex.Message, ParentForm)
                                        SetDefaultButtons()
                                    Finally
                                        Cursor.Current = CursorTmp
                                    End Try
                            End Select
                        End If
                    Catch ex As Exception
                        printMessage("Cannot change configuration", "Details: " & ex.Message, ParentForm)
                        SetDefaultButtons()
                    End Try
                End If
            Next

            ' Reached only when every item ran without an early Exit Sub.
            _isApplyingNotification = False

            If ShowModel Then
                If Engine3D IsNot Nothing Then
                    Engine3D.Refresh()
                End If
            End If
        End Sub

End Class
End Namespace
