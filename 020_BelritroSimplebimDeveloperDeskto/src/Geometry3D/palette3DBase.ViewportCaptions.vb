' Positions and shows caption labels over the viewports of a palette control. `_setupPalette1388`
' spreads eight primary captions from `_viewportCaptions` across two rows.
' `_addViewportSecondaryCaption` places a label from a given dictionary directly beneath the
' primary caption with the same index. It does so only when the bucket manager `pbm` holds a
' bucket for that index. Before these run, `_viewportCaptions` must hold the keys being used and
' `pbm` must be assigned, or the dictionary lookups and bucket query throw.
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

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

#Region "Palette definitions"

    ''' <summary>
    ''' Viewport layouts.
    ''' </summary>
    Private _viewportCaptions As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>
    ''' Viewport layouts. Simplified.
    ''' </summary>
    Private _viewportCaptionsCadfaster As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>
    ''' Palette model.
    ''' </summary>
    Private pbm As BucketManager

    ''' <summary>
    ''' Color of viewports. Viewport caption color.
    ''' </summary>
    Private _viewport1Color As Color

    ''' <summary>
    ''' Color of viewports. Viewport caption color.
    ''' </summary>
    Private _viewport2Color As Color

    ''' <summary>
    ''' Color of viewports. Viewport caption color.
    ''' </summary>
    Private _viewport3Color As Color

    ''' <summary>
    ''' Color of viewports. Viewport caption color.
    ''' </summary>
    Private _viewport4Color As Color

#Region "Palette setup"

    ''' <summary>
    ''' Places eight viewport captions in two rows of four.
    ''' </summary>
    Private Sub _setupPalette1388(width As Integer, height As Integer)

        Dim loc As Point

        ' Row 0
        loc = New Point()
        ' Centres the caption on the middle of an eighth-width column: odd multiples of width/8
        ' minus half the caption width. For example, width 800 and caption width 100 give 100 - 50
        ' = 50. `CInt` rounds halves to even, so width 804 gives 100.5, which rounds to 100.
        loc.X = CInt(1 * (width / 8)) - CInt(_viewportCaptions(0).Width / 2)
        loc.Y = 0
        _viewportCaptions(0).Location = loc
        ' `Show` and then `BringToFront` make the caption visible above sibling controls in the
        ' z-order.
        _viewportCaptions(0).Show()
        _viewportCaptions(0).BringToFront()

        loc = New Point()
        loc.X = CInt(3 * (width / 8)) - CInt(_viewportCaptions(1).Width / 2)
        loc.Y = 0
        _viewportCaptions(1).Location = loc
        _viewportCaptions(1).Show()
        _viewportCaptions(1).BringToFront()

        loc = New Point()
        loc.X = CInt(5 * (width / 8)) - CInt(_viewportCaptions(2).Width / 2)
        loc.Y = 0
        _viewportCaptions(2).Location = loc
        _viewportCaptions(2).Show()
        _viewportCaptions(2).BringToFront()

        loc = New Point()
        loc.X = CInt(7 * (width / 8)) - CInt(_viewportCaptions(3).Width / 2)
        loc.Y = 0
        _viewportCaptions(3).Location = loc
        _viewportCaptions(3).Show()
        _viewportCaptions(3).BringToFront()

        ' Row 1
        loc = New Point()
        loc.X = CInt(1 * (width / 8)) - CInt(_viewportCaptions(4).Width / 2)
        ' The second row starts at the vertical midpoint; height 600 gives Y = 300.
        loc.Y = CInt(height / 2)
        _viewportCaptions(4).Location = loc
        _viewportCaptions(4).Show()
        _viewportCaptions(4).BringToFront()

        loc = New Point()
        loc.X = CInt(3 * (width / 8)) - CInt(_viewportCaptions(5).Width / 2)
        loc.Y = CInt(height / 2)
        _viewportCaptions(5).Location = loc
        _viewportCaptions(5).Show()
        _viewportCaptions(5).BringToFront()

        loc = New Point()
        loc.X = CInt(5 * (width / 8)) - CInt(_viewportCaptions(6).Width / 2)
        loc.Y = CInt(height / 2)
        _viewportCaptions(6).Location = loc
        _viewportCaptions(6).Show()
        _viewportCaptions(6).BringToFront()

        loc = New Point()
        loc.X = CInt(7 * (width / 8)) - CInt(_viewportCaptions(7).Width / 2)
        loc.Y = CInt(height / 2)
        _viewportCaptions(7).Location = loc
        _viewportCaptions(7).Show()
        _viewportCaptions(7).BringToFront()

    End Sub



#End Region

#End Region

#Region "Palette implementation"



    ''' <summary>
    ''' Looks up both `dic(index)` and `_viewportCaptions(index)`, so both dictionaries need that
    ''' key once the bucket exists. Otherwise a `KeyNotFoundException` is raised. When no bucket
    ''' exists, the label is left untouched.
    ''' </summary>
    Private Sub _addViewportSecondaryCaption(dic As Dictionary(Of Integer, UltraFormattedLinkLabel), index As Integer, pointX As Integer, pointY As Integer, width As Integer, color As Color)

        Dim bucket As Bucket3D = Nothing

        If pbm.TryGetBucket(index, bucket) Then

            Dim loc As New Point()
            loc.X = pointX
            ' Stacks the secondary label below the primary caption of the same index. A `pointY`
            ' of 0 with a 20-pixel-high caption gives Y = 20.
            loc.Y = pointY + _viewportCaptions(index).Height

            dic(index).Width = width
            dic(index).Location = loc
            dic(index).Show()
            dic(index).BringToFront()

            ' The background colour is reapplied on every call, so the passed colour replaces any
            ' earlier one.
            dic(index).Appearance.BackColor = color

        End If

    End Sub

#End Region

End Class
End Namespace
