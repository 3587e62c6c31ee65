' A core object that carries a numeric rating, with a caption that falls back to the rating when
' no caption text is given.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.jalroNia.COBie
Partial Public Class COIRating

    Inherits CoreObject

    ''' <summary>
    ''' Shadows hides any base Value member, so code that holds a CoreObject reference reads the
    ''' base member instead.
    ''' </summary>
    Public Shadows Property Value As Double

    Public Sub New(ByVal Rating As Double, Optional ByVal Caption As String = "")
        MyBase.new()
        Me.Value = Rating
        ' An empty caption, which is the default, makes the rating itself the caption.
        If Caption.Length > 0 Then
            Me.Caption = Caption
        Else
            Me.Caption = Me.Value
        End If

    End Sub
End Class
End Namespace
