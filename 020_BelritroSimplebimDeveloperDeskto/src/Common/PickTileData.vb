' Renders a pick tile's data either as one HTML table row holding an image, or as plain text.
' GetHtml either encodes the object's ready-made bitmap, or it works from the sections in three
' steps. First it measures every translated key and value with the given font to size the columns.
' Then it trims each section's visible item count to fit the height limit. Finally it paints
' headers and rows into a new bitmap through DrawHeader, the two DrawString overloads and
' DrawText. The trimming step writes VisibleItemCount on the shared sections and the painting step
' reads it back, so the counts must be set before drawing.
Imports Belritro.Simplebim.Developer.Desktop
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Infragistics.Win.FormattedLinkLabel.FormattedLinkEditor
Imports VKdpkpKZuJub2B2Z3B

Namespace Common

    ''' <summary>
    ''' Extends PickData with tile rendering; the sections, their items and the bitmap come from the
    ''' base class.
    ''' </summary>
    Friend Class PickTileData
        Inherits PickData


#Region "Properties"

        ''' <summary>
        ''' Items of the section stored under the key "Texts"; that section must be a
        ''' PickDataSectionSingle, or DirectCast throws InvalidCastException.
        ''' </summary>
        Friend ReadOnly Property _Texts As SortedDictionary(Of String, String)
            Get
                Return DirectCast(GetSectionByKey("Texts"), PickDataSectionSingle).Items
            End Get
        End Property

        ''' <summary>
        ''' Items of the section stored under "Texts2", which must be a PickDataSectionTuple holding
        ''' a pair of strings per key, or DirectCast throws InvalidCastException.
        ''' </summary>
        Friend ReadOnly Property _Texts2 As SortedDictionary(Of String, Tuple(Of String, String))
            Get
                Return DirectCast(GetSectionByKey("Texts2"), PickDataSectionTuple).Items
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Compose the picktilehtml
        ''' </summary>
        Friend Function GetHtml(color As Color, titleFont As Font, maxHeight As Integer) As String

            Dim html As StringBuilder

            Dim size As SizeF

            Dim title_w As Integer, value_w As Integer, item2_w As Integer, w As Integer, line_height As Integer

            Dim img As Bitmap

            Dim graphic As Graphics, brush As SolidBrush

            Dim current_line As Integer, row_nr As Integer, width As Integer, height As Integer

            Dim title_font As Font

            Dim rows As Integer, extra_rows As Integer, added_rows As Integer, section_count As Integer

            Dim draw_section_header As Boolean

            Dim key_text As String

            Dim margin As Integer

            ' Pixels of maxHeight kept free of text rows; the row limit below works against
            ' maxHeight minus this margin.
            margin = 100

            html = New StringBuilder()

            ' A ready bitmap takes priority, and section items are drawn only when there is none;
            ' with neither, the result is an empty string.
            If Me.HasBitmap Then

                html.AppendFormat("<tr><td>{0}</td></tr>", EncodeImage(Me.Bitmap))

            ElseIf Me.HasSectionItems Then

                ' First pass: title_w becomes the widest translated key, value_w the widest value,
                ' item2_w the widest second tuple part, and rows the item count; all are measured
                ' with titleFont, not the bold header font.
                title_w = 0
                value_w = 0
                item2_w = 0
                rows = 0
                section_count = 0

                'Width and Height of the image
                For Each section As PickDataSectionBase In Sections

                    If section.HasItems Then

                        section_count += 1

                        If TypeOf section Is PickDataSectionSingle Then

                            Dim ps = DirectCast(section, PickDataSectionSingle)

                            For Each item In ps.Items

                                rows += 1

                                ' Keys are translated before measuring, so the widths match the
                                ' text drawn later.
                                key_text = Localization.Translate(item.Key)

                                size = TextRenderer.MeasureText(key_text, titleFont)

                                w = CInt(size.Width)

                                If w > title_w Then
                                    title_w = w
                                End If

                                size = TextRenderer.MeasureText(item.Value, titleFont)

                                w = CInt(size.Width)

                                If w > value_w Then
                                    value_w = w
                                End If

                                ' Line height is taken once, from the first measured value, plus 5
                                ' pixels of spacing; every later row reuses it.
                                If line_height = 0 Then
                                    line_height = CInt(size.Height) + 5
                                End If

                            Next

                        End If

                        If TypeOf section Is PickDataSectionTuple Then

                            Dim ps = DirectCast(section, PickDataSectionTuple)

                            For Each item In ps.Items

                                rows += 1

                                key_text = Localization.Translate(item.Key)

                                size = TextRenderer.MeasureText(key_text, titleFont)

                                w = CInt(size.Width)

                                If w > title_w Then
                                    title_w = w
                                End If

                                ' A tuple's value column must fit both parts side by side, so
                                ' their joined text is measured, plus 2 pixels.
                                size = TextRenderer.MeasureText(item.Value.Item1 & item.Value.Item2, titleFont)

                                w = CInt(size.Width) + 2

                                If w > value_w Then
                                    value_w = w
                                End If

                                size = TextRenderer.MeasureText(item.Value.Item2, titleFont)

                                w = CInt(size.Width)

                                If w > item2_w Then
                                    item2_w = w
                                End If

                                If line_height = 0 Then
                                    line_height = CInt(size.Height) + 5
                                End If

                            Next

                        End If

                    End If

                Next

                ' A lone section is drawn without a header line; with two or more, each section
                ' gets a header that occupies a row.
                If section_count = 1 Then

                    draw_section_header = False

                Else

                    draw_section_header = True

                    rows += section_count ' plus header line

                End If

#Region "Get max lines, set visible item count for each Section..."

                ' Example: maxHeight 400 and line_height 20 leave 300 pixels, so rows becomes 15
                ' whenever more rows than that are needed.
                If rows * line_height > maxHeight - margin Then

                    rows = CInt(Math.Floor((maxHeight - margin) / line_height))

                    If section_count = 1 Then

                        For Each section As PickDataSectionBase In Sections

                            If section.HasItems Then

                                ' One row is kept back for the "...(n)" marker, so with 15 rows
                                ' and 30 items, 14 items show and the 15th line reads "...(16)".
                                section.VisibleItemCount = rows - 1

                            End If

                        Next

                    Else

                        ' Each header takes one row, and one row is held for each section's "...(n)"
                        ' marker until that section is shown in full. The rest are handed out
                        ' round-robin, one item per section per pass, so a long section cannot crowd
                        ' out the short ones.
                        extra_rows = rows - 2 * section_count

                        ' Example: 15 rows over 3 sections leave 15 - 6 = 9 rows to hand out.
                        added_rows = 0

                        For i As Integer = 1 To extra_rows

                            For Each section As PickDataSectionBase In Sections

                                ' Sections already shown in full are skipped on later passes.
                                If section.VisibleItemCount <> section.ItemCount Then

                                    If section.HasItems Then

                                        section.VisibleItemCount += 1

                                        added_rows += 1

                                        ' A section that becomes complete no longer needs its
                                        ' "...(n)" marker row, so that row is added to the budget
                                        ' for the other sections.
                                        If section.VisibleItemCount = section.ItemCount Then
                                            extra_rows += 1
                                        End If

                                    End If

                                    ' Stops as soon as the budget is used up, both in this pass
                                    ' and in the outer loop.
                                    If added_rows = extra_rows Then
                                        Exit For
                                    End If

                                End If

                            Next

                            If added_rows = extra_rows Then
                                Exit For
                            End If

                        Next

                    End If

                Else

                    ' Everything fits, so each section shows all its items.
                    For Each section As PickDataSectionBase In Sections

                        section.VisibleItemCount = section.ItemCount

                    Next

                End If

#End Region

                ' 20 pixels separate the key column from the value column; height includes header
                ' rows, since rows counts them.
                width = title_w + 20 + value_w

                height = line_height * rows

                'Draw the image
#Region "Draw Text and Bitmap into image"

                ' A 32-bit ARGB image, filled with the given color as its background before any
                ' text is drawn.
                img = New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)

                graphic = Graphics.FromImage(img)

                brush = New SolidBrush(color)

                graphic.FillRectangle(brush, New Rectangle(0, 0, width, height))

                graphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

                graphic.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                graphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit

                ' Headers use a bold copy of titleFont; it is disposed together with the other
                ' drawing objects after encoding.
                title_font = New Font(titleFont.FontFamily, titleFont.Size, FontStyle.Bold)

                For Each section As PickDataSectionBase In Sections

                    If section.HasItems Then

                        'Draw the title
                        If draw_section_header Then

                            ' current_line starts at 0 and is shared by headers and items, so each
                            ' drawn row lands one line below the previous one across all sections.
                            current_line += 1

                            DrawHeader(graphic, section.Name, title_font, line_height, current_line, width)

                        End If

                        If TypeOf section Is PickDataSectionSingle Then

                            Dim ps = DirectCast(section, PickDataSectionSingle)

                            row_nr = 0

                            For Each item In ps.Items

                                current_line += 1

                                row_nr += 1

                                ' Items past VisibleItemCount are replaced by one marker giving
                                ' the number not shown, counting the current item: with 30 items
                                ' and row_nr 15 it reads "...(16)". The loop then ends.
                                If row_nr <= section.VisibleItemCount Then

                                    key_text = Localization.Translate(item.Key)

                                    DrawString(graphic, key_text, item.Value, titleFont, line_height, current_line, title_w, width, ps.ValueAlignRight)

                                Else

                                    DrawString(graphic, String.Format("...({0})", ps.ItemCount - row_nr + 1), String.Empty, titleFont, line_height, current_line, title_w, width, ps.ValueAlignRight)

                                    Exit For

                                End If

                            Next

                        End If

                        If TypeOf section Is PickDataSectionTuple Then

                            Dim ps = DirectCast(section, PickDataSectionTuple)

                            row_nr = 0

                            For Each item In ps.Items

                                current_line += 1

                                row_nr += 1

                                ' Same cut-off rule as for single sections, with the marker drawn
                                ' through the three-column overload and both value parts left
                                ' empty.
                                If row_nr <= section.VisibleItemCount Then

                                    key_text = Localization.Translate(item.Key)

                                    DrawString(graphic, key_text, item.Value.Item1, item.Value.Item2, titleFont, line_height, current_line, title_w, value_w, item2_w, width)

                                Else

                                    DrawString(graphic, String.Format("...({0})", ps.ItemCount - row_nr + 1), String.Empty, String.Empty, titleFont, line_height, current_line, title_w, value_w, item2_w, width)

                                    Exit For

                                End If

                            Next

                        End If

                    End If

                Next
#End Region

                ' The image is encoded before it and the other drawing objects are disposed below.
                html.AppendFormat("<tr><td>{0}</td></tr>", EncodeImage(img))

                title_font.Dispose()
                brush.Dispose()
                graphic.Dispose()
                img.Dispose()

            End If

            html.Append(String.Empty)

            Return html.ToString

        End Function

        ''' <summary>
        ''' Draws a section name in black at the row's top left, then a rule from 5 pixels past the
        ''' text to 5 pixels short of the right edge.
        ''' </summary>
        Private Sub DrawHeader(graphic As Graphics, text As String, font As Font, line_height As Integer, line_nr As Integer, width As Integer)

            Dim size As SizeF

            Dim w As Integer, l As Integer

            TextRenderer.DrawText(graphic, text, font, New Point(5, (line_nr - 1) * line_height + 5), Color.Black)

            size = TextRenderer.MeasureText(text, font)

            w = CInt(size.Width)

            ' The rule sits at the row's vertical middle, raised 2 pixels: with line_height 20 and
            ' line_nr 2 the text starts at y 25 and the line runs at y 33. CInt rounds halves to
            ' even, so 10.5 becomes 10.
            l = (line_nr - 1) * line_height + 5 + CInt(line_height / 2) - 2

            'Draw the line...
            graphic.DrawLine(Pens.Black, New Point(10 + w, l), New Point(width - 5, l))

        End Sub

        ''' <summary>
        ''' Draws a key in gray at x 5 and its value in black, either starting 10 pixels after the
        ''' widest key or, when align_right is set, ending at the image's right edge.
        ''' </summary>
        Private Sub DrawString(graphic As Graphics, textLeft As String, textRight As String, font As Font, line_height As Integer, line_nr As Integer, title_w As Integer, width As Integer, align_right As Boolean)

            Dim size As SizeF

            Dim w As Integer

            DrawText(graphic, textLeft, font, line_height, line_nr)

            If Not align_right Then

                TextRenderer.DrawText(graphic, textRight, font, New Point(title_w + 10, (line_nr - 1) * line_height + 5), Color.Black)

            Else

                size = TextRenderer.MeasureText(textRight, font)

                w = CInt(size.Width)

                TextRenderer.DrawText(graphic, textRight, font, New Point(width - w, (line_nr - 1) * line_height + 5), Color.Black)

            End If

        End Sub

        ''' <summary>
        ''' Draws a key in gray and a pair of values in black: textRight starts where the widest
        ''' second part begins, at width - item2_w, and textMiddle is measured and placed so it ends
        ''' exactly there, forming two right-aligned columns.
        ''' </summary>
        Private Sub DrawString(graphic As Graphics, textLeft As String, textMiddle As String, textRight As String, font As Font, line_height As Integer, line_nr As Integer, title_w As Integer, value_w As Integer, item2_w As Integer, width As Integer)

            Dim size As SizeF

            Dim w As Integer

            DrawText(graphic, textLeft, font, line_height, line_nr)

            size = TextRenderer.MeasureText(textMiddle, font)

            w = CInt(size.Width)

            TextRenderer.DrawText(graphic, textMiddle, font, New Point(width - item2_w - w, (line_nr - 1) * line_height + 5), Color.Black)

            TextRenderer.DrawText(graphic, textRight, font, New Point(width - item2_w, (line_nr - 1) * line_height + 5), Color.Black)

        End Sub

        ''' <summary>
        ''' All gray row text, keys and markers alike, starts at x 5 and 5 pixels below the top of
        ''' its row; position is 1-based.
        ''' </summary>
        Private Sub DrawText(graphic As Graphics, text As String, font As Font, line_height As Integer, position As Integer)
            'Write full string
            TextRenderer.DrawText(graphic, text, font, New Point(5, ((position - 1) * line_height) + 5), Color.Gray)
        End Sub

        ''' <summary>
        ''' Builds plain text, not markup: the title, then one item per line, with key and values
        ''' separated by spaces. Keys are not translated here, unlike in GetHtml.
        ''' </summary>
        Friend Function _Html() As String

            Dim take_title As Boolean = True

            Dim list = New StringBuilder

            list.AppendLine(Me.Title)

            For Each section In Sections

                If TypeOf section Is PickDataSectionSingle Then

                    Dim values = DirectCast(section, PickDataSectionSingle)

                    For Each item In values.Items

                        ' The title line already ends in a line break, so the first item follows
                        ' it directly and each later item starts a new line.
                        If take_title Then

                            take_title = False

                        Else

                            list.AppendLine()

                        End If

                        list.Append(item.Key)

                        ' For the key "Type" only the key itself is written, without its value.
                        If Not (item.Key = "Type") Then

                            list.Append(" ")
                            list.Append(item.Value)

                        End If

                    Next

                End If

                If TypeOf section Is PickDataSectionTuple Then

                    Dim values = DirectCast(section, PickDataSectionTuple)

                    For Each item In values.Items

                        If take_title Then

                            take_title = False

                        Else

                            list.AppendLine()

                        End If

                        ' Tuple items are written as key, first part and second part, separated by
                        ' single spaces.
                        list.Append(item.Key)
                        list.Append(" ")
                        list.Append(item.Value.Item1)
                        list.Append(" ")
                        list.Append(item.Value.Item2)

                    Next

                End If

            Next

            Return list.ToString

        End Function

        ''' <summary>
        ''' Removes bold and underline tags written exactly as &lt;B&gt;, &lt;/B&gt;, &lt;b&gt;,
        ''' &lt;/b&gt;, &lt;U&gt; and &lt;/U&gt;; other tags and other spellings stay. s must hold a
        ''' String, or DirectCast throws InvalidCastException.
        ''' </summary>
        Friend Shared Function CleanHtml(s As Object) As String

            Return DirectCast(s, String).Replace("<B>", "").Replace("</B>", "").Replace("<b>", "").Replace("</b>", "").Replace("<U>", "").Replace("</U>", "")

        End Function

#End Region

    End Class

End Namespace
