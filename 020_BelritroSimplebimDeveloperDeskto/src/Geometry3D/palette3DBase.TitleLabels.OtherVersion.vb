' Builds and drives the per-bucket labels of the 3D palette. CreateTitleLabels and
' CreateSymbolLabels each make ten UltraFormattedLinkLabel controls keyed 0 to 9, fill them from
' the bucket of the same number held by _viewportBucketManager, and store them in _titleLabels and
' _symbolLabels. A title label's Tag carries that number, which TitleLabel_DragDrop reads from
' both the target and the dragged label to find their buckets before swapping the two titles and
' refreshing the bucket list. GetPresentationListForHighlighted turns the highlighted mother rows
' of the current bucket into a presentation list, and ShowMessageToolTip shows a formatted message
' near the middle of the palette.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolTip

' Members of palette3DBase.TitleLabels from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' get the presentation list for the mother rows of the highlighted bucket
        ''' </summary>
        ''' <param name="view"></param>
        ''' <param name="rows"></param>
        ''' <param name="PrimaryMeasureView"></param>
        ''' <param name="PrimaryCube"></param>
        ''' <param name="solver"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetPresentationListForHighlighted( _
                                             ByVal view As RowView, _
                                             ByVal rows As RowViewCollection, _
                                             ByVal PrimaryMeasureView As Boolean, _
                                             ByVal PrimaryCube As Boolean, _
                                             ByVal solver As IPickSolver) _
                                             As KaConfigPresentationList
            Dim winner As KaConfigPresentationList
            Dim bucketNumber As Integer
            Dim bucket As Bucket3D
            Dim motherRows As RowViewCollection

            bucket = Nothing
            motherRows = Nothing

            ' Each failed step in this function returns Nothing instead of throwing, so callers
            ' must check the result for Nothing.
            If solver Is Nothing Then
                Return Nothing
            End If

            ' The bucket number comes from bbfosakgrtvjffvftkfat applied to the bucket list; a
            ' number with no bucket behind it in _viewportBucketManager ends the lookup with
            ' Nothing.
            bucketNumber = Me.bbfosakgrtvjffvftkfat(Me.getBucketList())

            'get bucket with number from associated bucketlist
            If Me._viewportBucketManager.TryGetBucket(bucketNumber, bucket) = False Then
                Return Nothing
            End If

            If bucket.TryGetMotherRowsForHighlighted(motherRows) = False Then
                Return Nothing
            End If

            ' An empty mother-row collection is treated like a failed lookup, so the solver only
            ' runs with at least one row.
            If motherRows.Count = 0 Then
                Return Nothing
            End If

            ' The solver gets the model view, the caller's arguments and the mother rows; CType
            ' then requires the result to be a KaConfigPresentationList, and a result of another
            ' reference type raises InvalidCastException here instead of returning Nothing.
            winner = CType(New PresentationListSolver(CType(Me.GetModelView(), ModelView)).Solve(view, rows, motherRows, PrimaryMeasureView, PrimaryCube, solver), KaConfigPresentationList)

            Return winner

        End Function

        ''' <summary>
        ''' Replaces _titleLabels with a new dictionary and makes one title label for each bucket
        ''' number 0 to 9, whether or not that bucket exists; a missing bucket just leaves the label
        ''' without text.
        ''' </summary>
        Private Sub CreateTitleLabels()

            Dim bucket As Bucket3D
            Dim fullText As UltraFormattedLinkLabel
            Dim buttons As EditorButton
            Dim h1 As Integer
            Dim label As UltraFormattedLinkLabel

            bucket = Nothing

            Me._titleLabels = New Dictionary(Of Integer, UltraFormattedLinkLabel)

            For h1 = 0 To 9

                'for title links
                fullText = New UltraFormattedLinkLabel()
                label = fullText

                'links on top (titles)
                With label
                    ' All ten labels get the same location, size and TabIndex; nothing in this
                    ' method spreads them apart.
                    .Location = New Point(379, 249)
                    .Name = String.Concat("TitleLabel", h1)
                    ' The Tag holds the bucket number; TitleLabel_DragDrop turns it back into a
                    ' bucket with CInt, so it must stay an Integer-convertible value.
                    .Tag = h1
                    .Size = New Size(100, 20)
                    .TabIndex = 11
                End With

                'bucket must exist for link label text
                If Me._viewportBucketManager.TryGetBucket(h1, bucket) Then
                    label.Value = bucket.Title
                End If

                With label
                    .Appearance.TextHAlign = HAlign.Left
                    .Appearance.TextTrimming = TextTrimming.Word
                    .Appearance.FontData.Bold = DefaultableBoolean.True
                    .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    ' AllowDrop lets one title be dropped onto another, which TitleLabel_DragDrop
                    ' handles.
                    .AllowDrop = True
                End With

                AddHandler label.MouseUp, AddressOf Me.TitleLabel_MouseUp
                AddHandler label.MouseMove, AddressOf Me.TitleLabel_MouseMove
                AddHandler label.MouseDown, AddressOf Me.TitleLabel_MouseDown
                AddHandler label.DragDrop, AddressOf Me.TitleLabel_DragDrop
                AddHandler label.DragOver, AddressOf Me.TitleLabel_DragOver

                ' Click handling and the two right-hand editor buttons are added only when
                ' _showTitleButtons is set; otherwise the label has just the mouse and drag
                ' handlers.
                If Me._showTitleButtons Then

                    AddHandler label.Click, AddressOf Me.TitleLabel_Click

                    buttons = New EditorButton("TitleButtonA")
                    buttons.Appearance.Image = My.Resources.TitleButtonA
                    label.ButtonsRight.Add(buttons)

                    buttons = New EditorButton("TitleButtonB")
                    buttons.Appearance.Image = My.Resources.TitleButtonB
                    label.ButtonsRight.Add(buttons)

                    AddHandler label.EditorButtonClick, AddressOf Me.TitleLabel_EditorButtonClick

                End If

                ' fullText refers to the same control, so clearing label does not change what goes
                ' into Controls and _titleLabels.
                label = Nothing

                Me.Controls.Add(fullText)
                ' Dictionary.Add throws on a duplicate key, but each key from 0 to 9 goes once
                ' into the freshly made dictionary.
                Me._titleLabels.Add(h1, fullText)

            Next

        End Sub

        ''' <summary>
        ''' Works like CreateTitleLabels but for symbol text: ten labels keyed 0 to 9 in a new
        ''' _symbolLabels dictionary, each filled with the SymbolText of the bucket of that number
        ''' when one exists; these labels get no Tag and no event handlers.
        ''' </summary>
        Private Sub CreateSymbolLabels()

            Dim bucket As Bucket3D
            Dim h1 As Integer
            Dim fullText As UltraFormattedLinkLabel

            bucket = Nothing

            Me._symbolLabels = New Dictionary(Of Integer, UltraFormattedLinkLabel)

            For h1 = 0 To 9

                fullText = New UltraFormattedLinkLabel()

                With fullText
                    'location of bucket over signs
                    .Location = New Point(379, 249)

                    'bucket number
                    .Name = "SymbolLabel" & h1.ToString()

                    .Size = New Size(150, 90)
                    .TabIndex = 11
                End With

                If Me._viewportBucketManager.TryGetBucket(h1, bucket) Then
                    fullText.Value = bucket.SymbolText
                End If

                With fullText
                    .HitTestNonText = False
                    .WrapText = True
                    .AccessibleName = "Symbol"
                    .MinimumSize = New Size(5, 5)
                End With

                fullText.BringToFront()

                Me.Controls.Add(fullText)
                Me._symbolLabels.Add(h1, fullText)

            Next

        End Sub

        ''' <summary>
        ''' event after drop of a title on another title
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub TitleLabel_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

            ' The sender is the label under the drop and the dragged label comes from the drag
            ' data under a fixed format name. Both Tags must map to existing buckets and the
            ' buckets must differ, or nothing happens. Example: dragging title 3 onto title 5
            ' passes bucket 5 and then bucket 3 to ActivateHighlightBucketDisplays, after which
            ' label 5 shows title 3's text and label 3 shows title 5's.
            Dim formattedLinkLabelStart As UltraFormattedLinkLabel
            Dim formattedLinkLabelStop As UltraFormattedLinkLabel

            Dim MouseOverBucket As Bucket3D
            Dim Bucket As Bucket3D

            Dim startText As String
            Dim stopText As String

            MouseOverBucket = Nothing
            Bucket = Nothing

            startText = String.Empty
            stopText = String.Empty

            If Not TypeOf sender Is UltraFormattedLinkLabel Then
                Return
            End If

            'start label
            formattedLinkLabelStart = CType(sender, UltraFormattedLinkLabel)

            If Not e.Data.GetDataPresent(DataFormats.GetFormat(16777435).Name) Then
                Return
            End If

            'get stop label
            formattedLinkLabelStop = CType(e.Data.GetData(DataFormats.GetFormat(16777435).Name), UltraFormattedLinkLabel)

            If Not Me._viewportBucketManager.TryGetBucket(CInt(formattedLinkLabelStart.Tag), MouseOverBucket) Then
                Return
            End If

            If Not Me._viewportBucketManager.TryGetBucket(CInt(formattedLinkLabelStop.Tag), Bucket) Then
                Return
            End If

            ' Comparing BucketNumber keeps a title dropped on itself from being swapped with
            ' itself.
            If MouseOverBucket.BucketNumber = Bucket.BucketNumber Then
                Return
            End If

            Me._viewportBucketManager.ActivateHighlightBucketDisplays(MouseOverBucket, Bucket, Me.getBucketList())

            'exchange the titles
            startText = DirectCast(formattedLinkLabelStart.Value, String)
            stopText = DirectCast(formattedLinkLabelStop.Value, String)

            formattedLinkLabelStart.Value = stopText
            formattedLinkLabelStop.Value = startText

            ' Drag-and-drop titles are rebuilt only when that display is on, while the bucket list
            ' is refreshed after every completed swap.
            If Me._showDragAndDropTitles Then
                Me.UpdateDragAndDropTitles()
            End If

            Me.getBucketList().Refresh()

        End Sub

        Private Sub ShowMessageToolTip(ByVal s As String)

            ' Shows s as a formatted "Message: " tooltip on the palette with a 750 ms initial
            ' delay and AutoPopDelay 0, then puts back the manager's earlier delays. The point is
            ' the centre shifted 138 left and 70 up: a client width of 800 and AvailableHeight of
            ' 600 give (262, 230) before conversion to screen coordinates.
            Dim initialDelay As Integer
            Dim autoPopDelay As Integer
            Dim size As Size
            Dim availHeight As Integer
            Dim maxWidth As Integer
            Dim p As Point

            initialDelay = Me.UltraToolTipManager1.InitialDelay
            autoPopDelay = Me.UltraToolTipManager1.AutoPopDelay

            Me._messageToolTipInfo.ToolTipTextStyle = ToolTipTextStyle.Formatted
            Me._messageToolTipInfo.ToolTipTextFormatted = String.Concat("Message: ", s)
            Me._messageToolTipInfo.ToolTipText = String.Empty

            Me.UltraToolTipManager1.InitialDelay = 750
            Me.UltraToolTipManager1.AutoPopDelay = 0

            Me.UltraToolTipManager1.SetUltraToolTip(Me, Me._messageToolTipInfo)

            size = Me.ClientSize
            availHeight = Me.AvailableHeight
            maxWidth = size.Width

            p = New Point()
            p.X = CInt(maxWidth / 2 - 138)
            p.Y = CInt(availHeight / 2 - 70)

            p = Me.PointToScreen(p)

            Me.UltraToolTipManager1.ShowToolTip(Me, p)

            Me.UltraToolTipManager1.InitialDelay = initialDelay
            Me.UltraToolTipManager1.AutoPopDelay = autoPopDelay

            Me.UltraToolTipManager1.Tag = "ToolTip"

        End Sub

End Class
End Namespace
