' Part 020's resources used by the 3D palette files (My.Resources): no .resx in the first commit.
' Strings are plain words made from their names; each image is a blank placeholder bitmap.
Namespace My.Resources

    Partial Friend Module Resources

        ''' <summary>
        ''' The text has no colon, padding or trailing space, so any separator shown next to the
        ''' label must come from the caller.
        ''' </summary>
        Friend ReadOnly Property LevelLabel() As String
            Get
                Return "Level"
            End Get
        End Property

        ''' <summary>
        ''' The label is bare text like LevelLabel, so a caller that joins the two labels supplies
        ''' its own spacing.
        ''' </summary>
        Friend ReadOnly Property ZoneLabel() As String
            Get
                Return "Zone"
            End Get
        End Property

        ''' <summary>
        ''' The body ends with a full stop as a full sentence, while NoSelectionCaption below is a
        ''' short title, so the two are meant to be used in different places.
        ''' </summary>
        Friend ReadOnly Property NoSelectionText() As String
            Get
                Return "Nothing is selected."
            End Get
        End Property

        Friend ReadOnly Property NoSelectionCaption() As String
            Get
                Return "No selection"
            End Get
        End Property

        ''' <summary>
        ''' This is paired with NoModelCaption in the same way as the selection texts: a full
        ''' sentence for the body and a short title for the caption.
        ''' </summary>
        Friend ReadOnly Property NoModelText() As String
            Get
                Return "No model is open."
            End Get
        End Property

        Friend ReadOnly Property NoModelCaption() As String
            Get
                Return "No model"
            End Get
        End Property

        ''' <summary>
        ''' The property name and its text differ in case, but callers reach it only by the property
        ''' name, so changing the wording cannot break any reference.
        ''' </summary>
        Friend ReadOnly Property simpleBIMTools() As String
            Get
                Return "Simplebim tools"
            End Get
        End Property

        ''' <summary>
        ''' The text ends in a colon and a space so the bad value can be appended directly, e.g.
        ''' "Invalid culling value: " &amp; "abc" gives "Invalid culling value: abc".
        ''' </summary>
        Friend ReadOnly Property InvalidCullingValue() As String
            Get
                Return "Invalid culling value: "
            End Get
        End Property

        ''' <summary>
        ''' The text is worded as a yes or no question and ends with a question mark, so it reads as
        ''' a confirmation before the configuration change is made.
        ''' </summary>
        Friend ReadOnly Property ChangingConfiguration() As String
            Get
                Return "Changing the viewport configuration resets the views. Continue?"
            End Get
        End Property

        ''' <summary>
        ''' Every bitmap getter builds a new System.Drawing.Bitmap on each read, so two reads return
        ''' two separate objects. Each caller owns the one it gets, and since Bitmap is IDisposable,
        ''' that caller is the one to dispose it.
        ''' </summary>
        Friend ReadOnly Property palette3DBase_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        ''' <summary>
        ''' The _16 and _32 suffixes match the pixel size built: 16 x 16 here and 32 x 32 for
        ''' palette3DBase_32.
        ''' </summary>
        Friend ReadOnly Property palette3DBase_16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property msg_information() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' The name with no suffix (mini_bbox) gives 16 x 16, and the _32 name gives 32 x 32, the
        ''' same pattern as bbox and bbox_32 further down.
        ''' </summary>
        Friend ReadOnly Property mini_bbox_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property mini_bbox() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property measurement() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' extent_domain_32 and extent_domain follow the same 32 and 16 pixel pairing.
        ''' </summary>
        Friend ReadOnly Property extent_domain_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property extent_domain() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property clipping_planes_show_hide() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property clipping_planes_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        ''' <summary>
        ''' The 16 in the name matches the 16 x 16 size that is built.
        ''' </summary>
        Friend ReadOnly Property blank16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property bbox_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property bbox() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' TitleButtonA and TitleButtonB are built the same way at 16 x 16, so they differ only by
        ''' name.
        ''' </summary>
        Friend ReadOnly Property TitleButtonB() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property TitleButtonA() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' StatusImage1 to StatusImage3 all have the same size, so choosing one index over another
        ''' never changes the space the image takes.
        ''' </summary>
        Friend ReadOnly Property StatusImage3() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StatusImage2() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StatusImage1() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' The DragAndDrop pair follows the suffix rule: 32 x 32 for _32 and 16 x 16 for _16.
        ''' </summary>
        Friend ReadOnly Property DragAndDrop_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property DragAndDrop_16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' ClippingPlanes and ClippingPlanesShowHide each have a _32 and a _16 form. First, Second
        ''' and Menu exist only as _32, so asking for a _16 form of those does not compile.
        ''' </summary>
        Friend ReadOnly Property ClippingPlanes_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanes_16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanesShowHide_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanesShowHide_16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanesSecond_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanesMenu_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property ClippingPlanesFirst_32() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

    End Module

    ''' <summary>Images of the 3D palette's context menu (blank placeholders).</summary>
    Friend NotInheritable Class images
        ''' <summary>
        ''' The class is NotInheritable and has only Shared properties, so it is read as
        ''' images.Close and so on, without an instance. Every image in it is 32 x 32, and each read
        ''' builds a new object.
        ''' </summary>
        Friend Shared ReadOnly Property Close() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property CubeLeft() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property FitAll() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property Forward() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property HideSelected() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property IsolateSelected() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property Rewind() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property ShowAll() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
        Friend Shared ReadOnly Property ZoomSelected() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
    End Class

    ''' <summary>Player images of the landing zone (blank placeholders).</summary>
    Friend NotInheritable Class Theme
        ''' <summary>
        ''' Player is nested inside Theme, so its images are reached as Theme.Player.plus and so on.
        ''' All six are 32 x 32.
        ''' </summary>
        Friend NotInheritable Class Player
            Friend Shared ReadOnly Property duplicate() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
            ''' <summary>
            ''' isolate, isolateMinus and isolatePlus are built the same way, so they differ only by
            ''' name.
            ''' </summary>
            Friend Shared ReadOnly Property isolate() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
            Friend Shared ReadOnly Property isolateMinus() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
            Friend Shared ReadOnly Property isolatePlus() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
            ''' <summary>
            ''' minus and plus sit alongside the isolate forms with the same 32 x 32 size.
            ''' </summary>
            Friend Shared ReadOnly Property minus() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
            Friend Shared ReadOnly Property plus() As System.Drawing.Bitmap
                Get
                    Return New System.Drawing.Bitmap(32, 32)
                End Get
            End Property
        End Class

    End Class

End Namespace
