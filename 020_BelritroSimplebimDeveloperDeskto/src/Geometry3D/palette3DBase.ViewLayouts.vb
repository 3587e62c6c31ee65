' Positions a dictionary of link labels over a grid of view cells, one label per cell, for layouts
' of five, six or seven cells. Each routine takes the drawing area's width and height, centres
' every label on a fixed fraction of the width, and puts it at the top of either the upper half (Y
' = 0) or the lower half (Y = pHeight / 2). Each label is then shown and brought to the front so
' it stays above whatever the cells draw. The dictionary must already hold labels under
' consecutive keys starting at 0 before any of these routines runs.
Option Explicit On
Imports Infragistics.Win.FormattedLinkLabel

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Labels keyed by cell index; the layout routines read keys 0 to n-1 directly, so a missing
    ''' key throws KeyNotFoundException.
    ''' </summary>
    Private lblsActive As System.Collections.Generic.Dictionary(Of Integer, UltraFormattedLinkLabel)
    Private activeLblFC As Color
    Private normalLblFC As Color


    ''' <summary>
    ''' Five cells: three labels on the top row at 2/8, 5/8 and 7/8 of the width, and two on the
    ''' bottom row under the last two top labels. The left part of the bottom row gets no label.
    ''' </summary>
    Private Sub adjust5Views(ByVal pWidth As Integer, ByVal pHeight As Integer)
        Dim pnt As System.Drawing.Point

        pnt = New System.Drawing.Point()
        ' Subtracting half the label width centres the label on its fraction. For example, pWidth
        ' 800 and label width 60 give 200 - 30 = 170. CInt rounds half to even, so a width of 61
        ' also gives 30.
        pnt.X = CInt(2 * (pWidth / 8)) - CInt(Me.lblsActive(0).Width / 2)
        pnt.Y = 0
        Me.lblsActive(0).Location = pnt
        Me.lblsActive(0).Show()
        Me.lblsActive(0).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(5 * (pWidth / 8)) - CInt(Me.lblsActive(1).Width / 2)
        pnt.Y = 0
        Me.lblsActive(1).Location = pnt
        Me.lblsActive(1).Show()
        Me.lblsActive(1).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(7 * (pWidth / 8)) - CInt(Me.lblsActive(2).Width / 2)
        pnt.Y = 0
        Me.lblsActive(2).Location = pnt
        Me.lblsActive(2).Show()
        Me.lblsActive(2).BringToFront()

        pnt = New System.Drawing.Point()
        ' The bottom-row X values repeat the top row's 5/8 and 7/8, so these labels line up with
        ' labels 1 and 2.
        pnt.X = CInt(5 * (pWidth / 8)) - CInt(Me.lblsActive(3).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(3).Location = pnt
        Me.lblsActive(3).Show()
        Me.lblsActive(3).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(7 * (pWidth / 8)) - CInt(Me.lblsActive(4).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(4).Location = pnt
        Me.lblsActive(4).Show()
        Me.lblsActive(4).BringToFront()
    End Sub

    ''' <summary>
    ''' Six cells in a 3x2 grid: the centres of thirds (1/6, 3/6, 5/6) on both rows, with labels 0
    ''' to 2 on top and 3 to 5 below.
    ''' </summary>
    Private Sub adjust6Views(ByVal pWidth As Integer, ByVal pHeight As Integer)
        Dim pnt As System.Drawing.Point

        pnt = New System.Drawing.Point()
        ' A narrow width or a wide label can make X negative, which puts part of the label off the
        ' left edge.
        pnt.X = CInt(1 * (pWidth / 6)) - CInt(Me.lblsActive(0).Width / 2)
        pnt.Y = 0
        Me.lblsActive(0).Location = pnt
        Me.lblsActive(0).Show()
        Me.lblsActive(0).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(3 * (pWidth / 6)) - CInt(Me.lblsActive(1).Width / 2)
        pnt.Y = 0
        Me.lblsActive(1).Location = pnt
        Me.lblsActive(1).Show()
        Me.lblsActive(1).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(5 * (pWidth / 6)) - CInt(Me.lblsActive(2).Width / 2)
        pnt.Y = 0
        Me.lblsActive(2).Location = pnt
        Me.lblsActive(2).Show()
        Me.lblsActive(2).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(1 * (pWidth / 6)) - CInt(Me.lblsActive(3).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(3).Location = pnt
        Me.lblsActive(3).Show()
        Me.lblsActive(3).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(3 * (pWidth / 6)) - CInt(Me.lblsActive(4).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(4).Location = pnt
        Me.lblsActive(4).Show()
        Me.lblsActive(4).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(5 * (pWidth / 6)) - CInt(Me.lblsActive(5).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(5).Location = pnt
        Me.lblsActive(5).Show()
        Me.lblsActive(5).BringToFront()
    End Sub

    ''' <summary>
    ''' Seven cells: four labels on the top row at 3/12, 7/12, 9/12 and 11/12, and three on the
    ''' bottom row aligned under the last three top labels.
    ''' </summary>
    Private Sub adjust7Views(ByVal pWidth As Integer, ByVal pHeight As Integer)
        Dim pnt As System.Drawing.Point

        pnt = New System.Drawing.Point()
        ' 3/12 is the centre of the left half. The other top-row positions are the centres of the
        ' three sixths in the right half.
        pnt.X = CInt(3 * (pWidth / 12)) - CInt(Me.lblsActive(0).Width / 2)
        pnt.Y = 0
        Me.lblsActive(0).Location = pnt
        Me.lblsActive(0).Show()
        Me.lblsActive(0).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(7 * (pWidth / 12)) - CInt(Me.lblsActive(1).Width / 2)
        pnt.Y = 0
        Me.lblsActive(1).Location = pnt
        Me.lblsActive(1).Show()
        Me.lblsActive(1).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(9 * (pWidth / 12)) - CInt(Me.lblsActive(2).Width / 2)
        pnt.Y = 0
        Me.lblsActive(2).Location = pnt
        Me.lblsActive(2).Show()
        Me.lblsActive(2).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(11 * (pWidth / 12)) - CInt(Me.lblsActive(3).Width / 2)
        pnt.Y = 0
        Me.lblsActive(3).Location = pnt
        Me.lblsActive(3).Show()
        Me.lblsActive(3).BringToFront()

        pnt = New System.Drawing.Point()
        ' Labels 4 to 6 reuse the X fractions of labels 1 to 3 at half height.
        pnt.X = CInt(7 * (pWidth / 12)) - CInt(Me.lblsActive(4).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(4).Location = pnt
        Me.lblsActive(4).Show()
        Me.lblsActive(4).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(9 * (pWidth / 12)) - CInt(Me.lblsActive(5).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(5).Location = pnt
        Me.lblsActive(5).Show()
        Me.lblsActive(5).BringToFront()

        pnt = New System.Drawing.Point()
        pnt.X = CInt(11 * (pWidth / 12)) - CInt(Me.lblsActive(6).Width / 2)
        pnt.Y = CInt(pHeight / 2)
        Me.lblsActive(6).Location = pnt
        Me.lblsActive(6).Show()
        Me.lblsActive(6).BringToFront()
    End Sub

End Class
End Namespace
