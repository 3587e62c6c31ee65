' Keeps the link labels drawn over the viewer's viewports in step with the buckets behind them,
' which `m_linkBucketManager` holds. A label's Tag holds its index, and that same number is used
' as the bucket index, as the key into `m_LinksCollection` and as the viewport number, so the
' three must stay aligned. Clicking a label, or choosing "EditBucket" from its drop-down, asks for
' a culling value and reapplies culling. "ClearBucket" moves the bucket's actors into the special
' bucket and resets it. `SwapWithMainBucket` exchanges a bucket with the one at index 0, and
' `ResizeLinkLabels` places the labels according to the viewport count.
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinEditors
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of palette3DBase.LinkColors from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Index 0 is the main bucket, so the method returns early for it. It also returns early
        ''' when only one bucket exists, when either bucket cannot be found, or when both indexes
        ''' lead to the same bucket id.
        ''' </summary>
        Private Sub SwapWithMainBucket(index As Integer)
            Dim bucket As Bucket3D = Nothing
            Dim mainBucket As Bucket3D = Nothing
            Dim linkText As String = String.Empty
            Dim mainLinkText As String = String.Empty

            If index = 0 Then
                Return
            End If

            If Me.m_linkBucketManager.GetBucketCount() = 1 Then
                Return
            End If

            If Not Me.m_linkBucketManager.TryGetBucket(index, bucket) Then
                Return
            End If

            If Not Me.m_linkBucketManager.TryGetBucket(0, mainBucket) Then
                Return
            End If

            If bucket.Id = mainBucket.Id Then
                Return
            End If

            ' Only the buckets are exchanged here. The label texts are swapped in the next block,
            ' so each label goes on naming the bucket that now sits behind its viewport.
            Me.m_linkBucketManager.SwapBuckets(bucket, mainBucket, Me.Viewer)

            ' Without a label collection, only the buckets and their viewports change.
            If Me.m_LinksCollection IsNot Nothing Then
                linkText = Me.m_LinksCollection(index).Text
                mainLinkText = Me.m_LinksCollection(0).Text
                Me.m_LinksCollection(index).Text = mainLinkText
                Me.m_LinksCollection(0).Text = linkText
            End If

            If Me._showDragAndDropTitles Then
                Me.RefreshDragAndDropTitles()
            End If

            ' Both affected viewports are rebuilt before a single refresh of the whole viewer.
            Me.UpdateViewport(0)
            Me.UpdateViewport(index)
            Me.Viewer.Refresh()
        End Sub

        ''' <summary>
        ''' The prompt offers the bucket's current CullingValue as its default. If there is no
        ''' parent culling identity, or the entry is blank, the bucket is left untouched.
        ''' </summary>
        Private Sub EditBucket(bucket As Bucket3D, linkIndex As Integer)
            Dim cullingValue As String = String.Empty
            Dim cullingIdentity As IdentityBase = Nothing
            Dim rowViews As RowViewCollection

            If Not Me.m_linkBucketManager.TryGetParentCullingPropertyIdentity(cullingIdentity) Then
                Return
            End If

            ' With validate set to True, an invalid value is rejected and the prompt comes back,
            ' until the value is valid or the user leaves it blank.
            If Not Me.TryGetCullingValue("Bucket", "Value of " & cullingIdentity.Name, cullingIdentity.Name, bucket.CullingValue, True, cullingValue) Then
                Return
            End If

            bucket.CullingValue = cullingValue

            rowViews = Nothing
            ' Rows are looked up from the bucket's current actor keys, so the new culling value
            ' reaches only actors already in this bucket.
            rowViews = Me.ModelView.GetRowViewCollection(bucket.ActorKeys)

            Me.m_linkBucketManager.ApplyCulling(rowViews, cullingIdentity, cullingValue)

            ' When titles are shown, the culling value becomes both the bucket title and the label
            ' text.
            If Me._showTitles Then
                bucket.Title = cullingValue
                Me.m_LinksCollection(linkIndex).Text = bucket.Title
            End If
        End Sub

        Private Sub subDropDownButton_EditorButtonClick(sender As Object, e As EditorButtonEventArgs)
            Dim bucket As Bucket3D = Nothing
            Dim linkIndex As Integer = 0
            Dim buttonKey As String
            Dim specialBucket As Bucket3D
            Dim movedActors As ActorKeyValueCollection
            Dim specialViewport As Integer
            Dim rowViews As RowViewCollection

            If Not TypeOf sender Is UltraFormattedLinkLabel Then
                Return
            End If

            ' The label's Tag must hold its index as a number, because `CInt` converts it here.
            linkIndex = CInt(CType(sender, UltraFormattedLinkLabel).Tag)

            If Not Me.m_linkBucketManager.TryGetBucket(linkIndex, bucket) Then
                Return
            End If

            ' Special buckets can be neither edited nor cleared from their label.
            If bucket.IsSpecialBucket Then
                Return
            End If

            buttonKey = e.Button.Key

            If buttonKey = "EditBucket" Then
                Me.EditBucket(bucket, linkIndex)
                Return
            ElseIf buttonKey = "ClearBucket" Then
                ' Choosing Cancel stops the clear before anything changes.
                If MsgBox("Clear the bucket filtered by " & bucket.CullingIdentity.Name & "?", MsgBoxStyle.OkCancel, "Bucket") <> MsgBoxResult.Ok Then
                    Return
                End If

                ' Actors are moved only when the bucket has culling. Without culling, only the
                ' layout refreshes further down run.
                If bucket.HasCulling Then
                    specialBucket = Nothing
                    movedActors = New ActorKeyValueCollection()

                    ' If there is no special bucket to receive the actors, the clear stops here,
                    ' before any viewport or bucket is touched.
                    If Not Me.m_linkBucketManager.TryFindSpecialBucket(specialBucket) Then
                        Return
                    End If

                    ' The keys are copied first. The bucket's own key list is emptied in the next
                    ' steps, and the same set is still needed afterwards for the special bucket
                    ' and for culling.
                    For Each actorKey As Integer In bucket.ActorKeys
                        movedActors.Add(actorKey)
                    Next

                    Me.Viewer.ClearViewport(linkIndex)

                    bucket.RemoveActors(movedActors)

                    If Me._showTitles Then
                        Me.m_LinksCollection(linkIndex).Text = Me._defaultBucketName
                    End If

                    ' The bucket is reset only after its actors are gone and its label has been
                    ' set back to the default bucket name.
                    Me.m_linkBucketManager.ResetBucket(bucket, linkIndex)

                    specialViewport = 0
                    ' When the special bucket has its own viewport, that viewport is cleared and
                    ' the actors are added with True, and it is repainted only if the bucket is
                    ' not hidden. Otherwise the actors are added with False and nothing is
                    ' repainted.
                    If Me.m_linkBucketManager.TryGetSpecialBucketViewport(specialViewport) Then
                        Me.Viewer.ClearViewport(specialViewport)
                        specialBucket.AddActors(movedActors, True)

                        If Not specialBucket.IsHidden Then
                            Me.UpdateViewport(specialViewport)
                            Me.Viewer.RefreshViewport(specialViewport)
                        End If
                    Else
                        specialBucket.AddActors(movedActors, False)
                    End If

                    rowViews = Nothing
                    rowViews = Me.ModelView.GetRowViewCollection(movedActors)

                    ' Culling for the moved rows is applied with an empty value. This reads
                    ' bucket.CullingIdentity, so it must run before the identity is cleared below.
                    Me.m_linkBucketManager.ApplyCulling(rowViews, bucket.CullingIdentity, String.Empty)

                    bucket.CullingIdentity = Nothing
                    bucket.CullingValue = String.Empty

                    movedActors = Nothing
                End If

                ' These refreshes run for every confirmed ClearBucket, whether or not any actors
                ' were moved.
                If Me._showTitles Then
                    Me.ResizeLinkLabels()
                End If

                If Me._showDragAndDropTitles Then
                    Me.RefreshDragAndDropTitles()
                End If

                If Me._showLabels Then
                    Me.RefreshLabels()
                End If
            End If
        End Sub

        ''' <summary>
        ''' The input is trimmed, so " 12 " is returned as "12". A blank entry, which includes a
        ''' cancelled input box, returns False and resets `m_almostDefaultSelectedIndex` to -1.
        ''' Result is True only when validate is set and the value passes `IsValidCullingValue`.
        ''' </summary>
        Private Function TryGetCullingValue(title As String, prompt As String, propertyName As String, defaultValue As String, validate As Boolean, ByRef value As String) As Boolean
            Dim result As Boolean

            value = InputBox(prompt, title, defaultValue, -1, -1)
            value = Trim(value)

            If value = String.Empty Then
                Me.m_almostDefaultSelectedIndex = -1
                result = False
            ElseIf validate Then
                If Me.m_linkBucketManager.IsValidCullingValue(value) Then
                    result = True
                Else
                    MsgBox(My.Resources.InvalidCullingValue & propertyName, MsgBoxStyle.OkOnly, title)
                    ' After the error message, the prompt reopens with the rejected text as its
                    ' default so the user can correct it. The value from the innermost call is
                    ' written back through the ByRef value.
                    result = Me.TryGetCullingValue(title, prompt, propertyName, value, validate, value)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Labels are brought in front of the viewports before they are placed. Only counts 1 to 10
        ''' are handled, and any other count leaves the labels where they are.
        ''' </summary>
        Private Sub ResizeLinkLabels()
            Dim controlSize As Size
            Dim availableHeight As Integer
            Dim controlWidth As Integer
            Dim viewportCount As Integer

            controlSize = Me.Size
            availableHeight = Me.AvailableHeight
            controlWidth = controlSize.Width

            For Each link As UltraFormattedLinkLabel In Me.m_LinksCollection.Values
                link.BringToFront()
            Next

            viewportCount = Me._numberOfViewports

            Select Case viewportCount
                Case 1
                    ResizeWithOneViewPort(controlWidth, availableHeight)
                Case 2
                    ResizeWithTwoViewPorts(controlWidth, availableHeight)
                Case 3
                    ResizeWithThreeViewPorts(controlWidth, availableHeight)
                Case 4
                    ResizeWithFourViewPorts(controlWidth, availableHeight)
                Case 5
                    ResizeWithFiveViewPorts(controlWidth, availableHeight)
                Case 6
                    ResizeWithSixViewPorts(controlWidth, availableHeight)
                Case 7
                    ResizeWithSevenViewPorts(controlWidth, availableHeight)
                Case 8
                    ResizeWithEightViewPorts(controlWidth, availableHeight)
                Case 9
                    ResizeWithNineViewPorts(controlWidth, availableHeight)
                Case 10
                    ResizeWithTenViewPorts(controlWidth, availableHeight)
            End Select
        End Sub

        Private Sub ResizeWithOneViewPort(controlWidth As Integer, availableHeight As Integer)
            Call Me.DrawRectangle(Me.m_LinksCollection, 0, 0, 0, controlWidth, Me._defaultForeColor)
        End Sub

        Private Sub ResizeWithTwoViewPorts(controlWidth As Integer, availableHeight As Integer)
            If Me.RendererType = Renderer.CADFASTER Then
                ' Labels are placed side by side at half width, and only for the CADFASTER
                ' renderer. With a width of 801, `CInt(400.5)` rounds to the even 400, so label 1
                ' starts at x 400 and is 400 wide.
                Call Me.DrawRectangle(Me.m_LinksCollection, 0, 0, 0, CInt(controlWidth / 2), Me._defaultForeColor)
                Call Me.DrawRectangle(Me.m_LinksCollection, 1, CInt(controlWidth / 2), 0, CInt(controlWidth / 2), Me._defaultForeColor)
            End If
        End Sub

        Private Sub ResizeWithThreeViewPorts(controlWidth As Integer, availableHeight As Integer)
            Select Case Me.RendererType
                Case Renderer.CADFASTER
                    ' Label 0 spans the left two thirds, and labels 1 and 2 are stacked in the
                    ' right third, the lower one starting at half the available height. For 900 by
                    ' 600: label 0 is at (0,0) and 600 wide, label 1 at (600,0), label 2 at
                    ' (600,300), both 300 wide. The renderers differ only in label 2's color.
                    Call Me.DrawRectangle(Me.m_LinksCollection, 0, 0, 0, CInt(2 * controlWidth / 3), Me._defaultForeColor)
                    Call Me.DrawRectangle(Me.m_LinksCollection, 1, CInt(2 * controlWidth / 3), 0, CInt(controlWidth / 3), Me._defaultForeColor)
                    Call Me.DrawRectangle(Me.m_LinksCollection, 2, CInt(2 * controlWidth / 3), CInt(availableHeight / 2), CInt(controlWidth / 3), Me._defaultBackColor)
                Case Else
                    Call Me.DrawRectangle(Me.m_LinksCollection, 0, 0, 0, CInt(2 * controlWidth / 3), Me._defaultForeColor)
                    Call Me.DrawRectangle(Me.m_LinksCollection, 1, CInt(2 * controlWidth / 3), 0, CInt(controlWidth / 3), Me._defaultForeColor)
                    Call Me.DrawRectangle(Me.m_LinksCollection, 2, CInt(2 * controlWidth / 3), CInt(availableHeight / 2), CInt(controlWidth / 3), Me._defaultForeColor)
            End Select
        End Sub

        ''' <summary>
        ''' A click on a label edits its bucket in the same way as the "EditBucket" button. Special
        ''' buckets and indexes with no bucket are ignored.
        ''' </summary>
        Private Sub lc_Click(sender As System.Object, e As EventArgs)
            Dim bucket As Bucket3D = Nothing
            Dim linkIndex As Integer = 0

            If TypeOf sender Is UltraFormattedLinkLabel Then
                linkIndex = CInt(CType(sender, UltraFormattedLinkLabel).Tag)

                If Me.m_linkBucketManager.TryGetBucket(linkIndex, bucket) Then
                    If Not bucket.IsSpecialBucket Then
                        Me.EditBucket(bucket, linkIndex)
                    End If
                End If
            End If
        End Sub

End Class
End Namespace
