Namespace Belritro.Simplebim.Editor
Partial Public Class SimplebimSplash

    Sub CloseMe(ByVal sender As Object, ByVal e As System.EventArgs)
        ' do additional tidy-up

        If BackgroundImage Is Nothing Then
            ' With no image there is nothing to dispose.
            Me.Close()
            Exit Sub
        End If

        ' dispose the BackgroundImage immediately
        ' this is normally deferred
        BackgroundImage.Dispose()

        Me.Close()
    End Sub

    Sub HideMe(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Hide the while background is updated
        ' without this form screen appears scrunged.
        Me.Visible = False
        Me.Refresh()

        ' Need this or image is garbage
        Application.DoEvents()
    End Sub

    Sub ShowMe(ByVal sender As Object, ByVal e As System.EventArgs)
        ' show the background so the client sees the change.
        Me.Visible = True
        Me.Refresh()
        ' Pumping pending messages lets the repaint finish before the caller continues.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Resizes about the current centre, e.g. Left 100 and Width 200 give centre 200; Width 300
    ''' then gives Left 50.
    ''' </summary>
    Sub Configure(ByVal image As Image, ByVal width As Integer, ByVal height As Integer)
        Dim newX As Integer
        Dim newY As Integer

        ' note current position
        newX = Me.Left + Me.Width \ 2
        newY = Me.Top + Me.Height \ 2

        Me.Width = width
        Me.Height = height
        Me.BackgroundImage = image
        Me.Refresh()

        Me.Left = newX - Me.Width \ 2
        Me.Top = newY - Me.Height \ 2
    End Sub

End Class
End Namespace
