' Lays out the WebStep window's viewports in fixed arrangements and answers size and position
' questions about them. Each Create method works out rectangles from the window width and height.
' Before each creation it writes the index into _viewportToBeCreated, and when its flag is set it
' stores the returned viewport in ViewPorts under that same index. GetViewportScale and
' GetViewportBounds later branch on ViewPorts.Count, so they only recognise a layout whose
' viewports were stored. Both re-read the current window size on every call instead of keeping the
' sizes used at creation.
#Region "Imports statements"

Imports Belritro.simplebim.Core.DC
Imports System.Windows.Forms
Imports System.Drawing
Imports Belritro.simplebim.Developer.Desktop.Geometry3D
Imports Belritro.simplebim.Core.Math
Imports WebStep
Imports Belritro.simplebim.Core.DataCube

#End Region

Partial Public Class CadFaster3DEngine
    Inherits I3DComponent
    Implements ICF_NotificationEvent, ICF_Notification

    'The engine compiled into this library functions as a WebStep wrapper. 

#Region "Private members"

    'reference to the host palette

#End Region

    ''' <summary>
    ''' Splits the window into a left half (index 0) and a right half (index 1). The second call
    ''' ends at (w, h), so the last two arguments of createViewport are the far edge, not a width. w
    ''' / 2 is a Double, and converting it to UInteger rounds half to even: w=801 gives 400.5 -&gt;
    ''' 400, while w=803 gives 401.5 -&gt; 402. Both viewports use the same rounded split.
    ''' </summary>
    Private Sub CreateSplitViewports(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)

        ' create two viewports
        _viewportToBeCreated = 0
        ' With the flag False the viewport is still created in the WebStep window but not
        ' recorded, so lookups based on ViewPorts.Count will not see it.
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(0, _wepstepWindow.createViewport(0, 0, CType(w / 2, UInteger), h))
        Else
            _wepstepWindow.createViewport(0, 0, CType(w / 2, UInteger), h)
        End If
        _viewportToBeCreated = 1
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(1, CType(_wepstepWindow.createViewport(CType(w / 2, UInteger), 0, w, h), ICF_ViewPort))
        Else
            _wepstepWindow.createViewport(CType(w / 2, UInteger), 0, w, h)
        End If
    End Sub

    ''' <summary>
    ''' Viewport 0 takes the left two thirds at full height, and the right third is split into top
    ''' (1) and bottom (2). The left and top pieces end one pixel before their neighbour starts.
    ''' With w=900 and h=600, 0 spans 0,0 to 599,600, 1 spans 600,0 to 900,299, and 2 spans 600,300
    ''' to 900,600.
    ''' </summary>
    Private Sub CreateThreeViewports(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
        ' create three viewports
        _viewportToBeCreated = 0
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(0, CType(_wepstepWindow.createViewport(0, 0, CType((2 * (w / 3)) - 1, UInteger), h), ICF_ViewPort))
        Else
            _wepstepWindow.createViewport(0, 0, CType((2 * (w / 3)) - 1, UInteger), h)
        End If
        _viewportToBeCreated = 1
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(1, _wepstepWindow.createViewport(CType(2 * (w / 3), UInteger), 0, w, CType((h / 2) - 1, UInteger)))
        Else
            _wepstepWindow.createViewport(CType(2 * (w / 3), UInteger), 0, w, CType((h / 2) - 1, UInteger))
        End If
        _viewportToBeCreated = 2
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(2, _wepstepWindow.createViewport(CType(2 * (w / 3), UInteger), CType(h / 2, UInteger), w, h))
        Else
            _wepstepWindow.createViewport(CType(2 * (w / 3), UInteger), CType(h / 2, UInteger), w, h)
        End If
    End Sub

    ''' <summary>
    ''' Quadrants in row-major order: 0 top-left, 1 top-right, 2 bottom-left, 3 bottom-right. Pieces
    ''' on the left and top stop one pixel short. With w=800 and h=600, 0 is 0,0 to 399,299 and 3 is
    ''' 400,300 to 800,600.
    ''' </summary>
    Private Sub CreateFourViewports(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
        ' create four viewports
        _viewportToBeCreated = 0
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(0, _wepstepWindow.createViewport(0, 0, CType((w / 2) - 1, UInteger), CType((h / 2) - 1, UInteger)))
        Else
            _wepstepWindow.createViewport(0, 0, CType((w / 2) - 1, UInteger), CType((h / 2) - 1, UInteger))
        End If
        _viewportToBeCreated = 1
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(1, _wepstepWindow.createViewport(CType(w / 2, UInteger), 0, w, CType((h / 2) - 1, UInteger)))
        Else
            _wepstepWindow.createViewport(CType(w / 2, UInteger), 0, w, CType((h / 2) - 1, UInteger))
        End If
        _viewportToBeCreated = 2
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(2, _wepstepWindow.createViewport(0, CType(h / 2, UInteger), CType((w / 2) - 1, UInteger), h))
        Else
            _wepstepWindow.createViewport(0, CType(h / 2, UInteger), CType((w / 2) - 1, UInteger), h)
        End If
        _viewportToBeCreated = 3
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(3, _wepstepWindow.createViewport(CType(w / 2, UInteger), CType(h / 2, UInteger), w, h))
        Else
            _wepstepWindow.createViewport(CType(w / 2, UInteger), CType(h / 2, UInteger), w, h)
        End If
    End Sub

    Private Sub CreateLayoutPlaceholderA(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
    End Sub

    Private Sub CreateLayoutPlaceholderB(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
    End Sub

    Private Sub CreateLayoutPlaceholderC(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
    End Sub

    Private Sub CreateLayoutPlaceholderD(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
    End Sub

    ''' <summary>
    ''' Nine equal cells, with index = row * 3 + column. Unlike the layouts above there is no
    ''' one-pixel gap, so neighbours share an edge coordinate. With w=900 the columns run 0-300,
    ''' 300-600 and 600-900.
    ''' </summary>
    Private Sub CreateGridViewports(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
        ' create nine viewports
        Dim num As Integer = 0
        For row = 0 To 2
            For column = 0 To 2
                _viewportToBeCreated = num
                If create_adBimWebstepAddon = True Then
                    ViewPorts.Add(num, _wepstepWindow.createViewport(CType(column * (w / 3), UInteger), CType(row * (h / 3), UInteger), CType((column + 1) * (w / 3), UInteger), CType((row + 1) * (h / 3), UInteger)))
                Else
                    _wepstepWindow.createViewport(CType(column * (w / 3), UInteger), CType(row * (h / 3), UInteger), CType((column + 1) * (w / 3), UInteger), CType((row + 1) * (h / 3), UInteger))
                End If
                num += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Viewport 0 fills the left half at full height. The right half gets a 3x3 grid with indices 1
    ''' to 9 in row-major order, each cell a third of halfWidth wide.
    ''' </summary>
    Private Sub CreateNestedGridViewports(w As UInteger, h As UInteger, create_adBimWebstepAddon As Boolean)
        ' create ten viewports
        Dim num As Integer = 0
        ' Rounded once and reused, so the grid starts at the same coordinate where viewport 0
        ' ends.
        Dim halfWidth As UInteger = CType(w / 2, UInteger)
        _viewportToBeCreated = 0
        If create_adBimWebstepAddon = True Then
            ViewPorts.Add(num, _wepstepWindow.createViewport(0, 0, halfWidth, h))
        Else
            _wepstepWindow.createViewport(0, 0, halfWidth, h)
        End If
        num += 1
        For row = 0 To 2
            For column = 0 To 2
                _viewportToBeCreated = num
                If create_adBimWebstepAddon = True Then
                    ' With w=1200 and h=900, halfWidth is 600 and cells are 200 wide. Index 9 (row
                    ' 2, column 2) spans 1000,600 to 1200,900.
                    ViewPorts.Add(num, _wepstepWindow.createViewport(CType(halfWidth + column * (halfWidth / 3), UInteger), CType(row * (h / 3), UInteger), CType(halfWidth + (column + 1) * (halfWidth / 3), UInteger), CType((row + 1) * (h / 3), UInteger)))
                Else
                    _wepstepWindow.createViewport(CType(halfWidth + column * (halfWidth / 3), UInteger), CType(row * (h / 3), UInteger), CType(halfWidth + (column + 1) * (halfWidth / 3), UInteger), CType((row + 1) * (h / 3), UInteger))
                End If
                num += 1
            Next
        Next
    End Sub


    ''' <summary>
    ''' Returns the viewport's share of the window width divided by the full window height, then
    ''' halved. numViewports is the viewport index. It only matters for the 3- and 10-viewport
    ''' layouts, where index 0 is wider than the others. The layout is identified by
    ''' ViewPorts.Count, not by this argument.
    ''' </summary>
    Private Function GetViewportScale(numViewports As Integer) As Double
        Dim h, w As UInteger

        _wepstepWindow.getWindowSize(w, h)
        ' A window that is not wider than it is tall gets 1 whatever the layout.
        If w <= h Then
            Return 1
        End If

        Select Case ViewPorts.Count
            Case 1
                ' A 1600x900 window gives 1600 / 900 / 2 ≈ 0.889 here. The two-viewport case gives
                ' 1600 / 2 / 900 / 2 ≈ 0.444. / on UInteger operands yields a Double, so nothing
                ' is truncated.
                Return CType(w, Double) / CType(h, Double) / 2
            Case 2
                Return w / 2 / h / 2
            Case 3
                If numViewports = 0 Then
                    Return 2 / 3 * w / h / 2
                Else
                    Return 1 / 3 * w / h / 2
                End If
            Case 4
                Return w / 2 / h / 2
            Case 9
                Return w / 3 / h / 2
            Case 10
                If numViewports = 0 Then
                    Return w / 2 / h / 2
                Else
                    Return w / 2 / 3 / h / 2
                End If
        End Select
        ' Any count without a case above gets 1. That includes 0, which is the count when the
        ' viewports were created with the flag off.
        Return 1
    End Function

    ''' <summary>
    ''' Returns the screen rectangle for viewport index num. Unlike the Create methods, Rectangle
    ''' takes a position plus a width and height. Every offset is added to the screen position of
    ''' _hostPalette's client origin. CInt rounds half to even, as the UInteger conversions do.
    ''' </summary>
    Private Function GetViewportBounds(num As Integer) As Rectangle
        Dim h, w As UInteger

        _wepstepWindow.getWindowSize(w, h)

        Dim p As Point = _hostPalette.PointToScreen(Point.Empty)
        Select Case ViewPorts.Count
            Case 1
                Return New Rectangle(p, New Size(w, h))
            Case 2
                If num = 0 Then
                    Return New Rectangle(p, New Size(CInt(w / 2), CInt(h)))
                Else
                    Return New Rectangle(p.X + CInt(w / 2), p.Y, CInt(w / 2), CInt(h))
                End If

            ' Mirrors CreateThreeViewports, but as sizes and without the one-pixel gaps. Index 0
            ' is two thirds wide at full height, and 1 and 2 stack in the right third.
            Case 3
                If num = 0 Then
                    Return New Rectangle(p, New Size(CInt(2 / 3 * w), h))
                ElseIf num = 1 Then
                    Return New Rectangle(p.X + CInt(2 / 3 * w), p.Y, CInt(1 / 3 * w), CInt(h / 2))
                Else
                    Return New Rectangle(p.X + CInt(2 / 3 * w), p.Y + CInt(h / 2), CInt(1 / 3 * w), CInt(h / 2))
                End If

            Case 4
                If num = 0 Then
                    Return New Rectangle(p.X, p.Y, CInt(w / 2), CInt(h / 2))
                ElseIf num = 1 Then
                    Return New Rectangle(p.X + CInt(w / 2), p.Y, CInt(w / 2), CInt(h / 2))
                ElseIf num = 2 Then
                    Return New Rectangle(p.X, p.Y + CInt(h / 2), CInt(w / 2), CInt(h / 2))
                ElseIf num = 3 Then
                    Return New Rectangle(p.X + CInt(w / 2), p.Y + CInt(h / 2), CInt(w / 2), CInt(h / 2))
                End If

            ' The column is num Mod 3 and the row is num \ 3, the same ordering as
            ' CreateGridViewports. With w=900, num 4 starts 300 right and h / 3 down.
            Case 9
                If num = 0 Then
                    Return New Rectangle(p.X, p.Y, CInt(w / 3), CInt(h / 3))
                ElseIf num = 1 Then
                    Return New Rectangle(p.X + CInt(1 * (w / 3)), p.Y, CInt(w / 3), CInt(h / 3))
                ElseIf num = 2 Then
                    Return New Rectangle(p.X + CInt(2 * (w / 3)), p.Y, CInt(w / 3), CInt(h / 3))
                ElseIf num = 3 Then
                    Return New Rectangle(p.X, p.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf num = 4 Then
                    Return New Rectangle(p.X + CInt(1 * (w / 3)), p.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf num = 5 Then
                    Return New Rectangle(p.X + CInt(2 * (w / 3)), p.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf num = 6 Then
                    Return New Rectangle(p.X, p.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf num = 7 Then
                    Return New Rectangle(p.X + CInt(1 * (w / 3)), p.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf num = 8 Then
                    Return New Rectangle(p.X + CInt(2 * (w / 3)), p.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                End If

            ' Cell widths are w / 6 because the grid fills half the window. With w=1200, h=900 and
            ' p at 0,0, num 5 is at 800,300 with size 200x300. For num 1, w / 2 equals 3 * (w /
            ' 6).
            Case 10
                If num = 0 Then
                    Return New Rectangle(p, New Size(CInt(w / 2), h))
                ElseIf num = 1 Then
                    Return New Rectangle(p.X + CInt(w / 2), p.Y, CInt(w / 6), CInt(h / 3))
                ElseIf num = 2 Then
                    Return New Rectangle(p.X + CInt(4 * (w / 6)), p.Y, CInt(w / 6), CInt(h / 3))
                ElseIf num = 3 Then
                    Return New Rectangle(p.X + CInt(5 * (w / 6)), p.Y, CInt(w / 6), CInt(h / 3))
                ElseIf num = 4 Then
                    Return New Rectangle(p.X + CInt(3 * (w / 6)), p.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf num = 5 Then
                    Return New Rectangle(p.X + CInt(4 * (w / 6)), p.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf num = 6 Then
                    Return New Rectangle(p.X + CInt(5 * (w / 6)), p.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf num = 7 Then
                    Return New Rectangle(p.X + CInt(3 * (w / 6)), p.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                ElseIf num = 8 Then
                    Return New Rectangle(p.X + CInt(4 * (w / 6)), p.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                ElseIf num = 9 Then
                    Return New Rectangle(p.X + CInt(5 * (w / 6)), p.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                End If

            Case Else
                Return New Rectangle(p, New Size(w, h))
        End Select

        ' An index that matches no branch within its layout leaves the Select and gets the whole
        ' window, the same as Case Else.
        Return New Rectangle(p, New Size(w, h))
    End Function

End Class
