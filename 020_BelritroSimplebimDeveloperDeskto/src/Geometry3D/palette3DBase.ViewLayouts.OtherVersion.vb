Imports Infragistics.Win.FormattedLinkLabel

' Members of palette3DBase.ViewLayouts from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Keys 0 to 3 must exist in lblsActive, or the Dictionary lookup throws KeyNotFoundException.
    ''' With any other renderer the labels are left where they are. Labels 0 and 1 (top row) get
    ''' activeLblFC and labels 2 and 3 (bottom row) get normalLblFC.
    ''' </summary>
    Private Sub adjust4Views(ByVal pWidth As Integer, ByVal pHeight As Integer)
        If Me.RendererType = Renderer.CADFASTER Then
            positionLabel(Me.lblsActive, 0, 0, 0, CInt(pWidth / 2), Me.activeLblFC)
            positionLabel(Me.lblsActive, 1, CInt(pWidth / 2), 0, CInt(pWidth / 2), Me.activeLblFC)
            positionLabel(Me.lblsActive, 2, 0, CInt(pHeight / 2), CInt(pWidth / 2), Me.normalLblFC)
            positionLabel(Me.lblsActive, 3, CInt(pWidth / 2), CInt(pHeight / 2), CInt(pWidth / 2), Me.normalLblFC)
        End If
    End Sub

End Class
End Namespace
