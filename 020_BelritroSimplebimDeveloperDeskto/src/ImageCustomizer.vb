Public Class ImageCustomizer

    'This is a dictionary for keeping the images by key
    Dim images As New Dictionary(Of String, Image)(1)

    'Overridable Color (the color to be replaced)
    Dim _overridableColor As Color? = Nothing

    'Override Color (the replacement color)
    Dim _overrideColor As Color? = Nothing

    ''' <summary>
    ''' Friend, so only code in this assembly can create instances.
    ''' </summary>
    Friend Sub New()
    End Sub


    ''' <summary>
    ''' Adds or replaces the image for a given image key.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="image"></param>
    Public Sub AddorReplaceImage(key As String, image As Image)
        ' Adding an existing key overwrites its image. A Nothing key makes the dictionary
        ' throw.
        If images.ContainsKey(key) Then
            images(key) = image
        Else
            images.Add(key, image)
        End If
    End Sub


    ''' <summary>
    ''' Tries to get the image with the given key
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function TryGetImage(key As String, ByRef image As Image) As Boolean
        Return images.TryGetValue(key, image)
    End Function


    ''' <summary>
    ''' Whether a color to be replaced is set
    ''' </summary>
    Public ReadOnly Property HasOverridableColor As Boolean
        Get
            Return _overridableColor.HasValue
        End Get
    End Property
    Public Sub SetOverridableColor(value As Color)
        _overridableColor = value
    End Sub
    Public Sub ClearOverridableColor()
        _overridableColor = Nothing
    End Sub


    ''' <summary>
    ''' Whether a replacement color is set
    ''' </summary>
    Public ReadOnly Property HasOverrideColor As Boolean
        Get
            Return _overrideColor.HasValue
        End Get
    End Property
    Public Sub SetOverrideColor(value As Color)
        _overrideColor = value
    End Sub
    Public Sub ClearOverrideColor()
        _overrideColor = Nothing
    End Sub

    Public Function GetCustomizedImage(key As String, size As ImageSize, ByRef [default] As Image) As Image

        'Local result
        Dim result As Image = Nothing

        'Try Get Image
        If size = ImageSize.Size16 Then
            If Not TryGetImage(String.Format("", key), result) Then
                ' If no small image is stored for this key, fall back to the size-32 lookup
                ' for the same key.
                result = GetCustomizedImage(key, ImageSize.Size32, Nothing)
            End If
        ElseIf size = ImageSize.Size24 Then
            If Not TryGetImage(String.Format("", key), result) Then
                result = GetCustomizedImage(key, ImageSize.Size32, Nothing)
            End If
        Else
            ' Size32 and any other size look up the key as given.
            TryGetImage(key, result)
        End If

        ' The default is used when nothing is stored, so the result can still be Nothing.
        If result Is Nothing Then
            result = [default]
        End If

        ' Recolouring needs both colours set. It also applies when the result is the caller's
        ' default image.
        If HasOverridableColor AndAlso HasOverrideColor Then
            ReplaceColorInImage(_overrideColor.Value, _overridableColor.Value, result)
        End If

        'Return Result
        Return result
    End Function

    ''' <summary>
    ''' item is ByRef. It is swapped for a new bitmap copy only when at least one pixel matched.
    ''' Otherwise the caller keeps its original image, and the source image is never edited.
    ''' </summary>
    Public Sub ReplaceColorInImage(overrideColor As Color, overridableColor As Color, ByRef item As Image)
        Dim replaced As Boolean = False
        If item Is Nothing Then Exit Sub
        ' This checks this instance's colour to be replaced, not the parameters. With none
        ' set, nothing is changed, whatever colours are passed.
        If HasOverridableColor Then
            Dim bmp As New Bitmap(item)

            For i As Integer = 0 To bmp.Width - 1
                For j As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(i, j) = overridableColor Then
                        bmp.SetPixel(i, j, overrideColor)
                        replaced = True
                    End If
                Next
            Next

            If replaced Then item = bmp Else bmp.Dispose()
        End If
    End Sub

    Private Sub Customizer_SetControlAppearance(sender As Object, e As Infragistics.Win.AppearanceBase)
        If sender Is Nothing Then Exit Sub
        ' Only string senders starting with "24_" whose appearance already holds an Image get
        ' a customized image.
        If TypeOf sender Is String Then
            Dim key As String = CStr(sender)
            If key.StartsWith("24_") Then
                Dim name As String = key.Substring(3)
                If e.Image IsNot Nothing AndAlso TypeOf e.Image Is Image Then
                    Dim defaultImage As Image = CType(e.Image, Image)
                    e.Image = GetCustomizedImage(name, ImageSize.Size32, defaultImage)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives every Infragistics button among the given controls (and the controls they hold) its
    ''' customized image: the button's Tag is the image key and its appearance the one whose
    ''' image is replaced, as Customizer_SetControlAppearance takes them.
    ''' </summary>
    Public Sub OverrideControlImages(controls As Windows.Forms.Control.ControlCollection)
        For Each item As Windows.Forms.Control In controls
            If TypeOf item Is Infragistics.Win.Misc.UltraButton Then
                Customizer_SetControlAppearance(item.Tag, CType(item, Infragistics.Win.Misc.UltraButton).Appearance)
            End If
            OverrideControlImages(item.Controls)
        Next
    End Sub
End Class
