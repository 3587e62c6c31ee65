' Maps a point in the control's area to the index of the viewport under it, for layouts of seven,
' eight, nine and ten viewports, and reports whether the layout holds a single viewport. Each
' mapping function compares x and y against fixed fractions of the width and height it is given,
' so the point and the size must be in the same coordinate space. The mapping functions keep no
' state; only the single-viewport check reads the class's shared viewport count.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinStatusBar

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

#Region " Data members "

        Private _defaultOthersName As String

        Private _bucketTitleColumnLabels As Dictionary(Of Integer, UltraFormattedLinkLabel)
        Private _bucketLabelColumnLabels As Dictionary(Of Integer, UltraFormattedLinkLabel)
        Private _identityOthersBucket As IdentityBase

#End Region

#Region " Viewport index "

        ''' <summary>
        ''' Returns the index of the viewport in a layout of seven viewports.
        ''' </summary>
        Friend Function GetViewportIndex7(ByVal x As Integer,
                                          ByVal y As Integer,
                                          ByVal width As Integer,
                                          ByVal height As Integer) As Integer

            Dim index As Integer

            ' The / operator divides in floating point, so the split points of odd sizes are not
            ' truncated. The left half maps to 0 whatever y is. The band from half to two thirds
            ' of the width gives 0 on top and 4 below, and the rest gives 2 and 6. Example with
            ' width 600 and height 400: x 350 is past 300 but below 400, and y 100 is in the top
            ' half, so the result is 0.
            If x < width / 2 Then

                index = 0

            ElseIf x < 4 * (width / 6) Then

                If y < height / 2 Then

                    index = 0

                Else

                    index = 4

                End If

            ElseIf y < height / 2 Then

                index = 2

            Else

                index = 6

            End If

            Return index

        End Function

        ''' <summary>
        ''' Returns the index of the viewport in a layout of eight viewports.
        ''' </summary>
        Friend Function GetViewportIndex8(ByVal x As Integer,
                                          ByVal y As Integer,
                                          ByVal width As Integer,
                                          ByVal height As Integer) As Integer

            Dim index As Integer

            ' The first three eighths of the width form three columns numbered 0 to 2 on top and 4
            ' to 6 below. Everything from three eighths rightward is one column, with 7 on top and
            ' 3 below. Example with width 800: x 150 lies between 100 and 200, so a y in the top
            ' half gives 1.
            If x < 1 * (width / 8) Then

                If y < height / 2 Then

                    index = 0

                Else

                    index = 4

                End If

            ElseIf x < 2 * (width / 8) Then

                If y < height / 2 Then

                    index = 1

                Else

                    index = 5

                End If

            ElseIf x < 3 * (width / 8) Then

                If y < height / 2 Then

                    index = 2

                Else

                    index = 6

                End If

            ElseIf y < height / 2 Then

                index = 7

            Else

                index = 3

            End If

            Return index

        End Function

        ''' <summary>
        ''' Returns the index of the viewport in a layout of nine viewports.
        ''' </summary>
        Friend Function GetViewportIndex9(ByVal x As Integer,
                                          ByVal y As Integer,
                                          ByVal width As Integer,
                                          ByVal height As Integer) As Integer

            Dim index As Integer

            ' A three by three grid numbered row by row, so the index is the row times three plus
            ' the column. A y at or beyond the height gives -1. An x at or beyond the width still
            ' lands in the right column, and negative values land in the first row or column.
            ' Example with width and height 300: x 250 and y 150 give row 1 and column 2, so the
            ' index is 5.
            If x < width / 3 Then

                If y < height / 3 Then

                    index = 0

                ElseIf y < 2 * (height / 3) Then

                    index = 3

                ElseIf y < 3 * (height / 3) Then

                    index = 6

                Else

                    index = -1

                End If

            ElseIf x < 2 * (width / 3) Then

                If y < height / 3 Then

                    index = 1

                ElseIf y < 2 * (height / 3) Then

                    index = 4

                ElseIf y < 3 * (height / 3) Then

                    index = 7

                Else

                    index = -1

                End If

            Else

                If y < height / 3 Then

                    index = 2

                ElseIf y < 2 * (height / 3) Then

                    index = 5

                ElseIf y < 3 * (height / 3) Then

                    index = 8

                Else

                    index = -1

                End If

            End If

            Return index

        End Function

        ''' <summary>
        ''' Returns the index of the viewport in a layout of ten viewports.
        ''' </summary>
        Friend Function GetViewportIndex10(ByVal x As Integer,
                                           ByVal y As Integer,
                                           ByVal width As Integer,
                                           ByVal height As Integer) As Integer

            Dim index As Integer

            ' The left half is viewport 0. The right half is cut at two thirds and five sixths of
            ' the width into three columns of three rows, numbered 1 to 9 row by row. A y at or
            ' beyond the height gives -1. Example with width 600 and height 300: x 450 passes 300
            ' and 400 but not 500, so it is the middle right-hand column, and y 250 is in the
            ' bottom row, giving 8.
            If x < width / 2 Then

                index = 0

            ElseIf x < 4 * (width / 6) Then

                If y < height / 3 Then

                    index = 1

                ElseIf y < 2 * (height / 3) Then

                    index = 4

                ElseIf y < 3 * (height / 3) Then

                    index = 7

                Else

                    index = -1

                End If

            ElseIf x < 5 * (width / 6) Then

                If y < height / 3 Then

                    index = 2

                ElseIf y < 2 * (height / 3) Then

                    index = 5

                ElseIf y < 3 * (height / 3) Then

                    index = 8

                Else

                    index = -1

                End If

            Else

                If y < height / 3 Then

                    index = 3

                ElseIf y < 2 * (height / 3) Then

                    index = 6

                ElseIf y < 3 * (height / 3) Then

                    index = 9

                Else

                    index = -1

                End If

            End If

            Return index

        End Function


#End Region

#Region " Events "


#End Region



        ''' <summary>
        ''' Returns True only when the viewport count is 1. Case 1 has no body, so control leaves
        ''' the Select and reaches the final Return True, while any other count returns False.
        ''' </summary>
        Private Function IsOneViewportVisible() As Boolean

            Select Case Me._numberOfViewports

                Case 1

                Case Else

                    Return False

            End Select

            Return True

        End Function


#Region " Adjust status bar panel width "


#End Region

    End Class

End Namespace
