' Part 020's resources (My.Resources): the first commit names them but ships no .resx. The strings
' are written in plain words; each image is a blank 16 x 16 placeholder bitmap.
Namespace My.Resources

    ''' <summary>
    ''' Each bitmap getter in this module builds a new object on every read, so the caller owns the
    ''' result and must dispose it.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The 16 suffix on the image names matches the 16 x 16 size that each getter builds.
        ''' </summary>
        Friend ReadOnly Property Cell16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Column16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property EmptyColumn16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property EmptyTable16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Properties16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Row16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property RowCollection16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Table16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property TableWithReferenceGeometry16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' Error is a Visual Basic keyword, so the name needs brackets to be declared as a
        ''' property. Callers can still write Resources.Error.
        ''' </summary>
        Friend ReadOnly Property [Error]() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Warning() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Info() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Exclamation() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Star() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Expand() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Folder() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' This is a composite format with two slots. For example, String.Format(text, "Main", 3)
        ''' gives "Free workspace layout: Main (3)". Passing fewer than two arguments throws a
        ''' FormatException.
        ''' </summary>
        Friend ReadOnly Property FreeWorkspaceLayout_ToStringFormat() As String
            Get
                Return "Free workspace layout: {0} ({1})"
            End Get
        End Property

        ''' <summary>
        ''' The text has no placeholder and no trailing space or punctuation, so the caller must add
        ''' a separator before appending the GUID.
        ''' </summary>
        Friend ReadOnly Property WarningModuleNotExistsWithGUID() As String
            Get
                Return "No workspace module is loaded with the GUID"
            End Get
        End Property

    End Module

    ''' <summary>
    ''' Every entry in this module is either a String.Format pattern or a short title.
    ''' </summary>
    Friend Module Strings

        ''' <summary>
        ''' The pattern has six slots, {0} to {5}. For example, arguments 0, 9, 2, 5, 10, 20 give
        ''' "rows 0 to 9, columns 2 to 5, size 10 x 20". Passing fewer than six arguments throws a
        ''' FormatException.
        ''' </summary>
        Friend ReadOnly Property Error_Developer_CropBitmap() As String
            Get
                Return "The bitmap could not be cropped (rows {0} to {1}, columns {2} to {3}, size {4} x {5})."
            End Get
        End Property

        Friend ReadOnly Property Common_Error_CopyError() As String
            Get
                Return "Copy failed"
            End Get
        End Property

        ''' <summary>
        ''' {1} comes before {0}, so the second argument goes right after the colon and the first
        ''' after it. For example, arguments ("denied", vbCrLf) give the colon, a line break, and
        ''' then "denied".
        ''' </summary>
        Friend ReadOnly Property Common_Error_CopyErrorMessage() As String
            Get
                Return "The text could not be copied to the clipboard:{1}{0}"
            End Get
        End Property

    End Module

End Namespace
