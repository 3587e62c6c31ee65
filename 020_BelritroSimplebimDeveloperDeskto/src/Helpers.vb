''' <summary>
''' Shared WinForms utilities that keep no state between calls: mapping control points to form
''' coordinates, deciding when a mouse move starts a drag, sizing to the widest text, trimming white
''' margins from a bitmap, building solid-color images, and copying text to the clipboard with error
''' reporting. The routines are independent of one another. CropBitmap and GetColorImage return new
''' bitmaps that the caller then owns.
''' </summary>
Public NotInheritable Class Helpers

#Region "Point conversion"

    ''' <summary>
    ''' The private constructor stops instantiation, so callers reach every member through the class
    ''' name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps through screen coordinates because the control and its form have different client
    ''' origins. FindForm returns Nothing for a control not on a form, so the control must already
    ''' be placed on one.
    ''' </summary>
    Public Shared Function ControlPointToForm(ByVal control As Control, ByVal point As Point) As Point
        Dim screenPoint As Point
        screenPoint = (control.PointToScreen(point))
        Return control.FindForm.PointToClient(screenPoint)
    End Function

    ''' <summary>
    ''' Overload for mouse handlers; it passes only the event's X and Y on to the Point version.
    ''' </summary>
    Public Shared Function StartDrag(downPos As Point, currentPos As MouseEventArgs) As Boolean
        Return StartDrag(downPos, New Point(currentPos.X, currentPos.Y))
    End Function

    ''' <summary>
    ''' Builds a rectangle of the system drag size centered on the press point and reports a drag
    ''' once the pointer leaves it.
    ''' </summary>
    Public Shared Function StartDrag(downPos As Point, currentPos As Point) As Boolean
        Dim dragRect As Rectangle

        dragRect = New Rectangle(downPos, SystemInformation.DragSize)

        ' Example: a drag size of 4x4 pressed at (10,10) gives X and Y 8..11. Contains excludes
        ' the right and bottom edges, so a move to (12,10) returns True.
        dragRect.X -= CInt(SystemInformation.DragSize.Width / 2)
        dragRect.Y -= CInt(SystemInformation.DragSize.Height / 2)

        Return Not dragRect.Contains(currentPos)
    End Function

#End Region

#Region "Font"
    ''' <summary>
    ''' Returns the widest measured string plus marginWidth, but never less than minWidth. An empty
    ''' sequence yields marginWidth, raised to minWidth if that is larger.
    ''' </summary>
    Public Shared Function GetMaxTextWidth(ByVal items As IEnumerable(Of String), _
                                           ByVal minWidth As Integer, _
                                           ByVal marginWidth As Integer, _
                                           ByVal graphics As Graphics, _
                                           ByVal fontName As String, _
                                           ByVal fontSize As Single, _
                                           ByVal fontStyle As FontStyle) As Integer
        Dim result As Integer = 0
        Using font As New Font(fontName, fontSize, fontStyle)
            Dim size As SizeF
            For Each item As String In items
                size = graphics.MeasureString(item, font)
                ' The width is rounded to an integer before comparing, so the result may be a
                ' fraction of a pixel narrower than the true text.
                If CInt(size.Width) > result Then result = CInt(size.Width)
            Next
        End Using
        result += marginWidth
        If minWidth > result Then result = minWidth
        Return result
    End Function
#End Region

#Region "Image"

    ''' <summary>
    ''' Trims uniform edge rows and columns, treating a pixel as blank only by its red channel being
    ''' 255. The crop begins at the last blank row or column of the leading run and stops before the
    ''' first blank one of the trailing run.
    ''' </summary>
    Public Shared Function CropBitmap(ByVal bmp As Bitmap) As Bitmap
        Dim startX As Integer
        Dim startY As Integer
        Dim endX As Integer
        Dim endY As Integer
        Dim newWidth As Integer
        Dim newHeight As Integer

        Dim width As Integer = bmp.Width
        Dim height As Integer = bmp.Height

        ' Each test stops at the first pixel whose red value is not 255, so non-blank lines are
        ' detected quickly.
        Dim isBlankRow As Func(Of Integer, Boolean) = Function(row As Integer) As Boolean
                                                         Dim color As Color
                                                         For col As Integer = 0 To width - 1
                                                             color = bmp.GetPixel(col, row)
                                                             If color.R <> 255 Then
                                                                 Return False
                                                             End If
                                                         Next
                                                         Return True
                                                     End Function

        Dim isBlankColumn As Func(Of Integer, Boolean) = Function(col As Integer) As Boolean
                                                            Dim color As Color
                                                            For row As Integer = 0 To height - 1
                                                                color = bmp.GetPixel(col, row)
                                                                If color.R <> 255 Then
                                                                    Return False
                                                                End If
                                                            Next
                                                            Return True
                                                        End Function

        ' Example: with rows 0-2 blank and row 3 drawn, startY ends at 2. When row 0 is already
        ' drawn, startY stays 0.
        startY = 0
        For rowIndex As Integer = 0 To height - 1
            If isBlankRow(rowIndex) Then
                startY = rowIndex
            Else
                Exit For
            End If
        Next

        ' For a height of 10 with rows 8-9 blank, endY becomes 8, giving newHeight 6 (rows 2..7).
        ' With no blank bottom rows it stays 0.
        endY = 0
        For rowIndex As Integer = height - 1 To 0 Step -1
            If isBlankRow(rowIndex) Then
                endY = rowIndex
            Else
                Exit For
            End If
        Next

        startX = 0
        endX = 0
        For colIndex As Integer = 0 To width - 1
            If isBlankColumn(colIndex) Then
                startX = colIndex
            Else
                Exit For
            End If
        Next

        For colIndex As Integer = width - 1 To 0 Step -1
            If isBlankColumn(colIndex) Then
                endX = colIndex
            Else
                Exit For
            End If
        Next

        ' An end index still at 0 means no trailing blank run was found, so the crop extends to
        ' the full width or height.
        If endX = 0 Then
            endX = width
        End If
        If endY = 0 Then
            endY = height
        End If

        newWidth = endX - startX
        newHeight = endY - startY

        ' A zero extent would make an empty bitmap, so that axis falls back to the whole source.
        If newWidth = 0 Then
            startX = 0
            newWidth = width
        End If
        If newHeight = 0 Then
            startY = 0
            newHeight = height
        End If

        Try
            Dim bitmap As New Bitmap(newWidth, newHeight)
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.DrawImage(bmp, _
                            New RectangleF(0, 0, _
                                           CType(newWidth, Single), CType(newHeight, Single)), _
                            New RectangleF(CType(startX, Single), _
                                           CType(startY, Single), _
                                           CType(newWidth, Single), _
                                           CType(newHeight, Single)), _
                            GraphicsUnit.Pixel)
            End Using
            Return bitmap
        Catch ex As Exception
            ' Wraps any drawing or allocation failure, such as a non-positive size, with all crop
            ' coordinates for diagnosis.
            Throw New Exception(String.Format(My.Resources.Strings.Error_Developer_CropBitmap, startY, endY, startX, endX, newWidth, newHeight), ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns a 32-bit ARGB bitmap filled edge to edge with the color, alpha included.
    ''' </summary>
    Public Shared Function GetColorImage(ByVal width As Integer, ByVal height As Integer, ByVal color As Color) As Image
        Dim bitmap As New Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(bitmap)
            Using brush As New SolidBrush(color)
                g.FillRectangle(brush, _
                                New Rectangle(0, 0, width, height))
            End Using
        End Using
        Return bitmap
    End Function

#End Region

#Region "Dialog"

    ''' <summary>
    ''' Clipboard access can fail, for example when another process holds it. The error is shown to
    ''' the user against parentForm instead of being thrown.
    ''' </summary>
    Public Shared Sub CopyToClipboard(ByVal item As String, ByVal parentForm As Form)
        Try
            Clipboard.SetText(item)
        Catch ex As Exception
            Messages.ShowError(My.Resources.Strings.Common_Error_CopyError, String.Format(My.Resources.Strings.Common_Error_CopyErrorMessage, ex.Message, Environment.NewLine), parentForm)
        End Try
    End Sub

#End Region
End Class
