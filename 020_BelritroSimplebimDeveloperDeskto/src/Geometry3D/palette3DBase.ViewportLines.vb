' Lays out the cube panels, a keyed set of formatted link labels, in one of three fixed
' arrangements. Each routine takes a width and a height and derives every panel's X, Y and width
' as fractions of them. DrawLine6 places seven panels, DrawLine4 eight and DrawLine3 nine, reading
' them from the shared CubePanels dictionary by keys counting up from 0. Only width and location
' are set, so panel heights stay as they were. Panels are shown and brought to front in key order,
' so where two overlap, the higher key ends on top.
Option Strict Off
Option Explicit On

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

#Region "Private variables"

    ''' <summary>
    ''' Keyed by panel index from 0. The layout routines read keys 0 to 6, 0 to 7 or 0 to 8 and
    ''' never add or remove entries. Each of those keys must be present before a routine runs, since
    ''' the dictionary indexer throws KeyNotFoundException for a missing key.
    ''' </summary>
    Private CubePanels As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)

#End Region

#Region "Line6"

    ''' <summary>
    ''' Draws the panels for the Line6 configuration.
    ''' </summary>
    Private Sub DrawLine6(ByVal width As Integer, ByVal height As Integer)

        ' Uses two rows. Panels 1 to 3 sit at half the height across the right half. On the row at
        ' the full height, panel 0 spans the left half and panels 4 to 6 sit across the right
        ' half. For width 100, panel 0 covers X 0 to 50, and panels 4 to 6 start at 50, 67 and 83.
        Dim Location As New Point

        Location.X = 0
        Location.Y = height
        ' CInt rounds a half to the nearest even number, so for width 101 this gives 50, not 51.
        CubePanels(0).Width = CInt(width / 2)
        CubePanels(0).Location = Location
        CubePanels(0).Show()
        CubePanels(0).BringToFront()

        Location = New Point
        Location.X = CInt(width / 2)
        Location.Y = CInt(height / 2)
        ' For width 100, this is CInt(16.67) = 17, and panel 2 starts at CInt(66.67) = 67.
        CubePanels(1).Width = CInt(width / 6)
        CubePanels(1).Location = Location
        CubePanels(1).Show()
        CubePanels(1).BringToFront()

        Location = New Point
        ' X steps by two twelfths of the width, as each panel is a sixth wide.
        Location.X = CInt(8 * width / 12)
        Location.Y = CInt(height / 2)
        CubePanels(2).Width = CInt(width / 6)
        CubePanels(2).Location = Location
        CubePanels(2).Show()
        CubePanels(2).BringToFront()

        Location = New Point
        ' For width 100, panel 2 ends at 67 + 17 = 84, while this one starts at CInt(83.33) = 83.
        ' The two share a pixel column, and this later panel is drawn over it.
        Location.X = CInt(10 * width / 12)
        Location.Y = CInt(height / 2)
        CubePanels(3).Width = CInt(width / 6)
        CubePanels(3).Location = Location
        CubePanels(3).Show()
        CubePanels(3).BringToFront()

        Location = New Point
        ' Six twelfths equals the half-width X of panel 1, so the lower three panels line up under
        ' the upper three.
        Location.X = CInt(6 * width / 12)
        Location.Y = height
        CubePanels(4).Width = CInt(width / 6)
        CubePanels(4).Location = Location
        CubePanels(4).Show()
        CubePanels(4).BringToFront()

        Location = New Point
        Location.X = CInt(8 * width / 12)
        Location.Y = height
        CubePanels(5).Width = CInt(width / 6)
        CubePanels(5).Location = Location
        CubePanels(5).Show()
        CubePanels(5).BringToFront()

        Location = New Point
        Location.X = CInt(10 * width / 12)
        Location.Y = height
        CubePanels(6).Width = CInt(width / 6)
        CubePanels(6).Location = Location
        CubePanels(6).Show()
        CubePanels(6).BringToFront()

    End Sub

#End Region

#Region "Line4"

    ''' <summary>
    ''' Draws the panels for the Line4 configuration.
    ''' </summary>
    Private Sub DrawLine4(ByVal width As Integer, ByVal height As Integer)

        ' Lays out a grid of two rows of four equal columns, each a quarter of the width wide.
        ' Panels 0 to 3 sit on the row at half the height and panels 4 to 7 on the row at the full
        ' height. For width 100 and height 80, columns start at X 0, 25, 50 and 75, and the rows
        ' sit at Y 40 and 80.
        Dim Location As New Point

        Location.X = 0
        Location.Y = CInt(height / 2)
        CubePanels(0).Width = CInt(width / 4)
        CubePanels(0).Location = Location
        CubePanels(0).Show()
        CubePanels(0).BringToFront()

        Location = New Point
        Location.X = CInt(1 * width / 4)
        Location.Y = CInt(height / 2)
        CubePanels(1).Width = CInt(width / 4)
        CubePanels(1).Location = Location
        CubePanels(1).Show()
        CubePanels(1).BringToFront()

        Location = New Point
        ' Position and width are rounded apart, so edges need not meet when the width is not a
        ' multiple of four. For width 10, panel 1 starts at CInt(2.5) = 2 and is 2 wide, ending at
        ' 4, while this panel starts at 5.
        Location.X = CInt(2 * width / 4)
        Location.Y = CInt(height / 2)
        CubePanels(2).Width = CInt(width / 4)
        CubePanels(2).Location = Location
        CubePanels(2).Show()
        CubePanels(2).BringToFront()

        Location = New Point
        Location.X = CInt(3 * width / 4)
        Location.Y = CInt(height / 2)
        CubePanels(3).Width = CInt(width / 4)
        CubePanels(3).Location = Location
        CubePanels(3).Show()
        CubePanels(3).BringToFront()

        Location = New Point
        Location.X = 0
        Location.Y = height
        CubePanels(4).Width = CInt(width / 4)
        CubePanels(4).Location = Location
        CubePanels(4).Show()
        CubePanels(4).BringToFront()

        Location = New Point
        Location.X = CInt(1 * width / 4)
        Location.Y = height
        CubePanels(5).Width = CInt(width / 4)
        CubePanels(5).Location = Location
        CubePanels(5).Show()
        CubePanels(5).BringToFront()

        Location = New Point
        Location.X = CInt(2 * width / 4)
        Location.Y = height
        CubePanels(6).Width = CInt(width / 4)
        CubePanels(6).Location = Location
        CubePanels(6).Show()
        CubePanels(6).BringToFront()

        Location = New Point
        Location.X = CInt(3 * width / 4)
        Location.Y = height
        CubePanels(7).Width = CInt(width / 4)
        CubePanels(7).Location = Location
        CubePanels(7).Show()
        CubePanels(7).BringToFront()

    End Sub

#End Region

#Region "Line3"

    ''' <summary>
    ''' Draws the panels for the Line3 configuration.
    ''' </summary>
    Private Sub DrawLine3(ByVal width As Integer, ByVal height As Integer)

        ' Each panel is a third of the width wide and steps one third right and one third down, so
        ' panels 0 to 2 form a diagonal. For width 90 and height 60, they sit at (0, 20), (30, 40)
        ' and (60, 60).
        Dim Location As New Point

        Location.X = 0
        Location.Y = CInt(1 * height / 3)
        CubePanels(0).Width = CInt(width / 3)
        CubePanels(0).Location = Location
        CubePanels(0).Show()
        CubePanels(0).BringToFront()

        Location = New Point
        Location.X = CInt(1 * width / 3)
        Location.Y = CInt(2 * height / 3)
        CubePanels(1).Width = CInt(width / 3)
        CubePanels(1).Location = Location
        CubePanels(1).Show()
        CubePanels(1).BringToFront()

        Location = New Point
        Location.X = CInt(2 * width / 3)
        ' 3 * height / 3 comes back as the height itself, so this step lands on the same Y as the
        ' full-height rows of the other layouts.
        Location.Y = CInt(3 * height / 3)
        CubePanels(2).Width = CInt(width / 3)
        CubePanels(2).Location = Location
        CubePanels(2).Show()
        CubePanels(2).BringToFront()

        ' Panels 3 to 5 take the same three spots as panels 0 to 2, and panels 6 to 8 take them
        ' again. With BringToFront called in key order, panels 6, 7 and 8 end on top in their
        ' spots.
        Location = New Point
        Location.X = 0
        Location.Y = CInt(1 * height / 3)
        CubePanels(3).Width = CInt(width / 3)
        CubePanels(3).Location = Location
        CubePanels(3).Show()
        CubePanels(3).BringToFront()

        Location = New Point
        Location.X = CInt(1 * width / 3)
        Location.Y = CInt(2 * height / 3)
        CubePanels(4).Width = CInt(width / 3)
        CubePanels(4).Location = Location
        CubePanels(4).Show()
        CubePanels(4).BringToFront()

        Location = New Point
        Location.X = CInt(2 * width / 3)
        Location.Y = CInt(3 * height / 3)
        CubePanels(5).Width = CInt(width / 3)
        CubePanels(5).Location = Location
        CubePanels(5).Show()
        CubePanels(5).BringToFront()

        Location = New Point
        Location.X = 0
        Location.Y = CInt(1 * height / 3)
        CubePanels(6).Width = CInt(width / 3)
        CubePanels(6).Location = Location
        CubePanels(6).Show()
        CubePanels(6).BringToFront()

        Location = New Point
        Location.X = CInt(1 * width / 3)
        Location.Y = CInt(2 * height / 3)
        CubePanels(7).Width = CInt(width / 3)
        CubePanels(7).Location = Location
        CubePanels(7).Show()
        CubePanels(7).BringToFront()

        Location = New Point
        Location.X = CInt(2 * width / 3)
        Location.Y = CInt(3 * height / 3)
        CubePanels(8).Width = CInt(width / 3)
        CubePanels(8).Location = Location
        CubePanels(8).Show()
        CubePanels(8).BringToFront()

    End Sub

#End Region

End Class
End Namespace
