Imports Infragistics.Win.FormattedLinkLabel

' Members of palette3DBase.ScaleLabels from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <param name="maxWidth">
    ''' Sirka scale v pixeloch
    ''' </param>
    ''' <param name="maxHeight">
    ''' Vyska scale v pixeloch
    ''' </param>
    Private Sub ShowScaleLabels(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        ShowFocusableScaleLabels(labelsScaleMinMax, 0, 0, maxHeight, maxWidth, textColor)
    End Sub

End Class
End Namespace
