' Lays out the caption labels drawn over the viewports of a 3D palette. setupPalettes hides the
' existing captions, then picks a layout routine by _numberOfViewports and passes it the palette
' width and height. Layout routines such as the 3x3 grid and the large-left-plus-3x3 layout work
' out each viewport's top-left corner and width from those sizes, and hand them to
' _addViewportBucket. _addViewportBucket looks up the bucket for that index through pbm and sets
' the text, position, visibility, colors and button state of the label at that index. The
' CADFASTER renderer gets small pixel offsets in both places.
Imports System.Windows.Forms
Imports Infragistics.Win
Imports JalroNia.Core.DataCube
Imports JalroNia.Core.Math
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports JalroNia.Core.Application
Imports JalroNia.Core.Runtime

' Members of palette3DBase.ViewportCaptions from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Shows and styles the caption at index in dic for one viewport; index must be a key of dic,
    ''' because every dic(index) access uses the Dictionary indexer.
    ''' </summary>
    Private Sub _addViewportBucket(dic As Dictionary(Of Integer, UltraFormattedLinkLabel), index As Integer, pointX As Integer, pointY As Integer, width As Integer, color As Color)

        Dim bucket As Bucket3D = Nothing
        Dim resVal As String = String.Empty

        Dim canBeMoved As Boolean = False
        Dim canClose As Boolean = False

        ' There are three outcomes: a bucket exists, so its name is shown and both title buttons
        ' are enabled; there is no bucket but _defaultBucketName is non-empty, so that name is
        ' shown with the buttons disabled; or neither holds, so the label is left as it was,
        ' neither shown nor restyled.
        If pbm.TryGetBucket(index, bucket) Then
            resVal = bucket.Name
            canBeMoved = True
            canClose = True
        Else
            If Not String.IsNullOrEmpty(_defaultBucketName) Then
                resVal = _defaultBucketName
                canBeMoved = True
            End If
        End If

        If canBeMoved Then

            ' axis represents location in viewport
            Dim axis As New Point()

            ' CADFASTER moves the label 2 pixels right and 1 down and makes it 6 narrower; for
            ' example, a cell at (333, 0) that is 334 wide gives a label at (335, 1) that is 328
            ' wide.
            If RendererType = Renderer.CADFASTER Then
                axis.X = pointX + 2
                axis.Y = pointY + 1
                dic(index).Width = width - 6
            Else
                axis.X = pointX
                axis.Y = pointY
                dic(index).Width = width
            End If

            dic(index).Text = resVal
            dic(index).Location = axis
            dic(index).Show()
            dic(index).BringToFront()

            dic(index).Appearance.BackColor = color
            dic(index).Appearance.BorderColor = color
            ' The button state changes only when title buttons are shown; otherwise the buttons
            ' keep whatever Enabled value they had.
            If _showTitleButtons Then
                If canClose Then
                    dic(index).ButtonsRight(ResourceStrings.ButtonRemoveBucket).Enabled = True
                    dic(index).ButtonsRight(ResourceStrings.ButtonRunAVD).Enabled = True
                Else
                    dic(index).ButtonsRight(ResourceStrings.ButtonRemoveBucket).Enabled = False
                    dic(index).ButtonsRight(ResourceStrings.ButtonRunAVD).Enabled = False
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' place palette
    ''' </summary>
    Private Sub setupPalettes()

        Dim pbWidth As Integer
        Dim pbHeight As Integer
        ' The width comes from the whole control size, but the height comes from AvailableHeight
        ' rather than Me.Size.Height.
        Dim pbSize As Size = Me.Size
        pbHeight = AvailableHeight
        pbWidth = pbSize.Width

        ' Every caption in _viewportCaptionsCadfaster is hidden before the layout routine runs, so
        ' only captions shown again afterwards stay visible.
        For Each caption As UltraFormattedLinkLabel In _viewportCaptionsCadfaster.Values
            caption.Hide()
        Next

        ' A value outside 1 to 10 matches no case, so all those captions stay hidden.
        Select Case _numberOfViewports
            Case 1
                setupPaletteWith1Viewports(pbWidth, pbHeight)

            Case 2
                setupPaletteWith2Viewports(pbWidth, pbHeight)

            Case 3
                setupPaletteWith3Viewports(pbWidth, pbHeight)

            Case 4
                setupPaletteWith4Viewports(pbWidth, pbHeight)

            Case 5
                setupPaletteWith5Viewports(pbWidth, pbHeight)

            Case 6
                setupPaletteWith6Viewports(pbWidth, pbHeight)

            Case 7
                setupPaletteWith7Viewports(pbWidth, pbHeight)

            Case 8
                setupPaletteWith8Viewports(pbWidth, pbHeight)

            Case 9
                setupPaletteWith9Viewports(pbWidth, pbHeight)

            Case 10
                setupPaletteWith10Viewports(pbWidth, pbHeight)

        End Select

    End Sub

    ''' <summary>
    ''' Places nine viewport buckets in a 3x3 grid.
    ''' </summary>
    Private Sub _setupPalette2833(width As Integer, height As Integer)

        ' Only the CADFASTER renderer gets captions here; with any other renderer this method
        ' places nothing.
        If RendererType = Renderer.CADFASTER Then

            ' CADFASTER

            _addViewportBucket(_viewportCaptions, 0, 0, 0, CInt(Math.Floor(width / 3)) + 3, _viewport1Color)
            ' Column starts use CInt of the exact third, which rounds to the nearest value with
            ' halves going to even, while widths use Math.Floor plus a small pad for each column;
            ' with width 1000 the columns start at 0, 333 and 667 and are 336, 334 and 335 wide
            ' before the CADFASTER inset.
            _addViewportBucket(_viewportCaptions, 1, CInt(1 * (width / 3)), CInt(0 * height / 3), CInt(Math.Floor(width / 3)) + 1, _viewport1Color)
            _addViewportBucket(_viewportCaptions, 2, CInt(2 * (width / 3)), CInt(0 * height / 3), CInt(Math.Floor(width / 3)) + 2, _viewport1Color)

            ' In the lower rows the left column moves 3 pixels right and loses its pad; each row
            ' has its own color: _viewport1Color, then _viewport2Color, then _viewport3Color.
            _addViewportBucket(_viewportCaptions, 3, CInt(0 * (width / 3)) + 3, CInt(1 * height / 3), CInt(Math.Floor(width / 3)) + 0, _viewport2Color)
            _addViewportBucket(_viewportCaptions, 4, CInt(1 * (width / 3)), CInt(1 * height / 3), CInt(Math.Floor(width / 3)) + 1, _viewport2Color)
            _addViewportBucket(_viewportCaptions, 5, CInt(2 * (width / 3)), CInt(1 * height / 3), CInt(Math.Floor(width / 3)) + 2, _viewport2Color)

            _addViewportBucket(_viewportCaptions, 6, CInt(0 * (width / 3)) + 3, CInt(2 * height / 3), CInt(Math.Floor(width / 3)) + 0, _viewport3Color)
            _addViewportBucket(_viewportCaptions, 7, CInt(1 * (width / 3)), CInt(2 * height / 3), CInt(Math.Floor(width / 3)) + 1, _viewport3Color)
            _addViewportBucket(_viewportCaptions, 8, CInt(2 * (width / 3)), CInt(2 * height / 3), CInt(Math.Floor(width / 3)) + 2, _viewport3Color)

        End If

    End Sub

    ''' <summary>
    ''' Places ten viewport buckets: one large viewport on the left, a 3x3 grid on the right.
    ''' </summary>
    Private Sub _setupPalette612317(width As Integer, height As Integer)

        If RendererType = Renderer.CADFASTER Then

            ' Index 0 covers the left half, Floor(width/2) + 3 wide; indices 1 to 9 form a 3x3
            ' grid in the right half, stepping by sixths; with width 1200 the columns start at
            ' 600, 800 and 1003 and are 203, 205 and 200 wide, and the rows start at 0, height/3
            ' and 2*height/3.
            _addViewportBucket(_viewportCaptions, 0, 0, 0, CInt(Math.Floor(width / 2)) + 3, _viewport1Color)
            _addViewportBucket(_viewportCaptions, 1, CInt(3 * (width / 6)), CInt(0 * height / 3), CInt(Math.Floor(width / 6)) + 3, _viewport1Color)
            _addViewportBucket(_viewportCaptions, 2, CInt(4 * (width / 6)), CInt(0 * height / 3), CInt(Math.Floor(width / 6)) + 5, _viewport1Color)
            _addViewportBucket(_viewportCaptions, 3, CInt(5 * (width / 6)) + 3, CInt(0 * height / 3), CInt(Math.Floor(width / 6)), _viewport1Color)

            _addViewportBucket(_viewportCaptions, 4, CInt(3 * (width / 6)), CInt(1 * height / 3), CInt(Math.Floor(width / 6)) + 3, _viewport2Color)
            _addViewportBucket(_viewportCaptions, 5, CInt(4 * (width / 6)), CInt(1 * height / 3), CInt(Math.Floor(width / 6)) + 5, _viewport2Color)
            _addViewportBucket(_viewportCaptions, 6, CInt(5 * (width / 6)) + 3, CInt(1 * height / 3), CInt(Math.Floor(width / 6)), _viewport2Color)

            _addViewportBucket(_viewportCaptions, 7, CInt(3 * (width / 6)), CInt(2 * height / 3), CInt(Math.Floor(width / 6)) + 3, _viewport3Color)
            _addViewportBucket(_viewportCaptions, 8, CInt(4 * (width / 6)), CInt(2 * height / 3), CInt(Math.Floor(width / 6)) + 5, _viewport3Color)
            _addViewportBucket(_viewportCaptions, 9, CInt(5 * (width / 6)) + 3, CInt(2 * height / 3), CInt(Math.Floor(width / 6)), _viewport3Color)

        Else

            ' Without CADFASTER there are no pads or offsets, and the grid colors alternate by
            ' index: odd indices use _viewport1Color and even ones use _viewport4Color, which
            ' gives a checkerboard across the right-hand grid.
            _addViewportBucket(_viewportCaptions, 0, 0, 0, CInt(width / 2), _viewport1Color)
            _addViewportBucket(_viewportCaptions, 1, CInt(3 * (width / 6)), CInt(0 * height / 3), CInt(width / 6), _viewport1Color)
            _addViewportBucket(_viewportCaptions, 2, CInt(4 * (width / 6)), CInt(0 * height / 3), CInt(width / 6), _viewport4Color)
            _addViewportBucket(_viewportCaptions, 3, CInt(5 * (width / 6)), CInt(0 * height / 3), CInt(width / 6), _viewport1Color)

            _addViewportBucket(_viewportCaptions, 4, CInt(3 * (width / 6)), CInt(1 * height / 3), CInt(width / 6), _viewport4Color)
            _addViewportBucket(_viewportCaptions, 5, CInt(4 * (width / 6)), CInt(1 * height / 3), CInt(width / 6), _viewport1Color)
            _addViewportBucket(_viewportCaptions, 6, CInt(5 * (width / 6)), CInt(1 * height / 3), CInt(width / 6), _viewport4Color)

            _addViewportBucket(_viewportCaptions, 7, CInt(3 * (width / 6)), CInt(2 * height / 3), CInt(width / 6), _viewport1Color)
            _addViewportBucket(_viewportCaptions, 8, CInt(4 * (width / 6)), CInt(2 * height / 3), CInt(width / 6), _viewport4Color)
            _addViewportBucket(_viewportCaptions, 9, CInt(5 * (width / 6)), CInt(2 * height / 3), CInt(width / 6), _viewport1Color)

        End If

    End Sub

End Class
End Namespace
