' Lays out between two and six formatted link labels at the left, middle and right edges of an
' area of the given width and height, one method per label count. Each method takes labels from
' the shared labelsScaleMinMax dictionary by the keys 0 up to the count minus one. It sets each
' label's width and location, shows it and raises it in z-order. The dictionary must be built and
' hold those keys before any of these methods runs, or the indexer throws. None of these methods
' hides a label it does not place, so labels shown by an earlier layout stay visible.
Imports Infragistics.Win.FormattedLinkLabel

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl


#Region "Scale labels"

    ''' <summary>
    ''' Splits the width in half along the bottom edge. CInt rounds halves to even, so for maxWidth
    ''' 301 the value 150.5 becomes 150: both labels are 150 wide, the second starts at X 150, and
    ''' the pair covers 300 of the 301 pixels.
    ''' </summary>
    Private Sub ShowTwoScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        Dim labelLocation As Point
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = maxHeight
        labelsScaleMinMax(0).Width = CInt(maxWidth / 2)
        labelsScaleMinMax(0).Location = labelLocation
        labelsScaleMinMax(0).Show()
        ' Raising each label to the top of its parent's z-order keeps sibling controls from
        ' drawing over it after it is shown.
        labelsScaleMinMax(0).BringToFront()
        ' Point is a value type, and Location took a copy of it, so building a new point here
        ' leaves the first label where it is.
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 2)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(1).Width = CInt(maxWidth / 2)
        labelsScaleMinMax(1).Location = labelLocation
        labelsScaleMinMax(1).Show()
        labelsScaleMinMax(1).BringToFront()
    End Sub

    ''' <summary>
    ''' Makes one wide label and a narrower right-hand column. For maxWidth 100, 2*100/3 = 66.67
    ''' rounds to 67 and 100/3 = 33.33 rounds to 33, so label 0 spans 0 to 67 on the bottom edge.
    ''' Labels 1 and 2 are 33 wide at X 67, one at the bottom and one at half height.
    ''' </summary>
    Private Sub ShowThreeScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        Dim labelLocation As Point
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = maxHeight
        labelsScaleMinMax(0).Width = CInt(2 * maxWidth / 3)
        labelsScaleMinMax(0).Location = labelLocation
        labelsScaleMinMax(0).Show()
        labelsScaleMinMax(0).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(2 * maxWidth / 3)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(1).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(1).Location = labelLocation
        labelsScaleMinMax(1).Show()
        labelsScaleMinMax(1).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(2 * maxWidth / 3)
        labelLocation.Y = CInt(maxHeight / 2)
        labelsScaleMinMax(2).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(2).Location = labelLocation
        labelsScaleMinMax(2).Show()
        labelsScaleMinMax(2).BringToFront()
    End Sub

    ''' <summary>
    ''' Places a two-by-two layout on rows at half height and full height. Each label is a quarter
    ''' of the width but starts at X 0 or at half the width. For maxWidth 200 the labels are 50 wide
    ''' at X 0 and X 100.
    ''' </summary>
    Private Sub ShowFourScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        Dim labelLocation As Point
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = CInt(maxHeight / 2)
        labelsScaleMinMax(0).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(0).Location = labelLocation
        labelsScaleMinMax(0).Show()
        labelsScaleMinMax(0).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 2)
        labelLocation.Y = CInt(maxHeight / 2)
        labelsScaleMinMax(1).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(1).Location = labelLocation
        labelsScaleMinMax(1).Show()
        labelsScaleMinMax(1).BringToFront()
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = maxHeight
        labelsScaleMinMax(2).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(2).Location = labelLocation
        labelsScaleMinMax(2).Show()
        labelsScaleMinMax(2).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 2)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(3).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(3).Location = labelLocation
        labelsScaleMinMax(3).Show()
        labelsScaleMinMax(3).BringToFront()
    End Sub

    ''' <summary>
    ''' Places label 0 at half width on the bottom-left, plus a two-by-two block of quarter-width
    ''' labels on the right half. For maxWidth 400, label 0 is 200 wide at X 0 on the bottom row.
    ''' Labels 1 and 3 sit at X 200 and X 300 at half height. Labels 4 and 2 sit at X 200 and X 300
    ''' on the bottom row.
    ''' </summary>
    Private Sub ShowFiveScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        Dim labelLocation As Point
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = maxHeight
        labelsScaleMinMax(0).Width = CInt(maxWidth / 2)
        labelsScaleMinMax(0).Location = labelLocation
        labelsScaleMinMax(0).Show()
        labelsScaleMinMax(0).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 2)
        labelLocation.Y = CInt(maxHeight / 2)
        labelsScaleMinMax(1).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(1).Location = labelLocation
        labelsScaleMinMax(1).Show()
        labelsScaleMinMax(1).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(3 * maxWidth / 4)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(2).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(2).Location = labelLocation
        labelsScaleMinMax(2).Show()
        labelsScaleMinMax(2).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(3 * maxWidth / 4)
        labelLocation.Y = CInt(maxHeight / 2)
        labelsScaleMinMax(3).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(3).Location = labelLocation
        labelsScaleMinMax(3).Show()
        labelsScaleMinMax(3).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 2)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(4).Width = CInt(maxWidth / 4)
        labelsScaleMinMax(4).Location = labelLocation
        labelsScaleMinMax(4).Show()
        labelsScaleMinMax(4).BringToFront()
    End Sub

    ''' <summary>
    ''' Places a three-by-two layout of third-width labels, with the top row at Y 0 and the bottom
    ''' row at maxHeight. Keys 0 to 2 run left to right on the top row, and keys 3 to 5 do the same
    ''' on the bottom row.
    ''' </summary>
    Private Sub ShowSixScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        Dim labelLocation As Point
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = 0
        labelsScaleMinMax(0).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(0).Location = labelLocation
        labelsScaleMinMax(0).Show()
        labelsScaleMinMax(0).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 3)
        labelLocation.Y = 0
        labelsScaleMinMax(1).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(1).Location = labelLocation
        labelsScaleMinMax(1).Show()
        labelsScaleMinMax(1).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(2 * maxWidth / 3)
        labelLocation.Y = 0
        labelsScaleMinMax(2).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(2).Location = labelLocation
        labelsScaleMinMax(2).Show()
        labelsScaleMinMax(2).BringToFront()
        labelLocation = New Point
        labelLocation.X = 0
        labelLocation.Y = maxHeight
        labelsScaleMinMax(3).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(3).Location = labelLocation
        labelsScaleMinMax(3).Show()
        labelsScaleMinMax(3).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(maxWidth / 3)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(4).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(4).Location = labelLocation
        labelsScaleMinMax(4).Show()
        labelsScaleMinMax(4).BringToFront()
        labelLocation = New Point
        labelLocation.X = CInt(2 * maxWidth / 3)
        labelLocation.Y = maxHeight
        labelsScaleMinMax(5).Width = CInt(maxWidth / 3)
        labelsScaleMinMax(5).Location = labelLocation
        labelsScaleMinMax(5).Show()
        labelsScaleMinMax(5).BringToFront()
    End Sub
#End Region


#Region "Others"
    ''' <summary>
    ''' Holds the pool of scale labels keyed by position index, which every layout method reads
    ''' directly.
    ''' </summary>
    Private labelsScaleMinMax As Dictionary(Of Integer, UltraFormattedLinkLabel)
    Private textColor As Color
#End Region

End Class
End Namespace
