' Part 021's resources that its files name but the first commit does not hold: the strings in plain
' words made from their names, each image a blank 16 x 16 placeholder. The rest are in Resources.Designer.vb.
Namespace Global.Belritro.Simplebim.Developer.Desktop.My.Resources

    Partial Module Resources

        ''' <summary>
        ''' Each getter here builds its value in place on every read. Nothing is cached or looked up
        ''' in a resource table, so an edit takes effect directly, and no culture setting changes
        ''' the text.
        ''' </summary>
        Friend ReadOnly Property AutomaticLayer() As String
            Get
                Return "Automatic layer"
            End Get
        End Property

        Friend ReadOnly Property CubifyProgressTitle() As String
            Get
                Return "Cubify"
            End Get
        End Property

        Friend ReadOnly Property DecubifyProgressTitle() As String
            Get
                Return "Decubify"
            End Get
        End Property

        Friend ReadOnly Property EmptyFailMessage() As String
            Get
                Return "The operation failed."
            End Get
        End Property

        ''' <summary>
        ''' The single format item {0} is filled through String.Format. For example,
        ''' String.Format(ExportingFile, "model") gives "Exporting file model", and formatting it
        ''' with no argument throws FormatException.
        ''' </summary>
        Friend ReadOnly Property ExportingFile() As String
            Get
                Return "Exporting file {0}"
            End Get
        End Property

        Friend ReadOnly Property ExportStepName() As String
            Get
                Return "Export"
            End Get
        End Property

        ''' <summary>
        ''' The extension comes back without a leading dot. A caller that builds a file name or
        ''' dialog filter from it has to add the dot itself, as in "*." &amp; "cube".
        ''' </summary>
        Friend ReadOnly Property GENERIC_BUILDING_MODEL_FILE_EXTENSION() As String
            Get
                Return "cube"
            End Get
        End Property

        Friend ReadOnly Property GENERIC_BUILDING_MODEL_FILE_TYPE_DESCRIPTION() As String
            Get
                Return "Cube file"
            End Get
        End Property

        ''' <summary>
        ''' The text ends with a space, so concatenated text stays separated: "Import error in "
        ''' &amp; "model" reads "Import error in model".
        ''' </summary>
        Friend ReadOnly Property ImportErrorIn() As String
            Get
                Return "Import error in "
            End Get
        End Property

        Friend ReadOnly Property ImportErrorMessage() As String
            Get
                Return "Import error"
            End Get
        End Property

        Friend ReadOnly Property LayerProgressTitle() As String
            Get
                Return "Layer"
            End Get
        End Property

        Friend ReadOnly Property LogErrorQuestion() As String
            Get
                Return "Do you want to see the log?"
            End Get
        End Property

        Friend ReadOnly Property EvaluationLicense() As String
            Get
                Return "Evaluation license"
            End Get
        End Property

        Friend ReadOnly Property AcademicLicense() As String
            Get
                Return "Academic license"
            End Get
        End Property

        Friend ReadOnly Property TrialLicense() As String
            Get
                Return "Trial license"
            End Get
        End Property

        Friend ReadOnly Property PartnerLicense() As String
            Get
                Return "Partner license"
            End Get
        End Property

        Friend ReadOnly Property SaveDialogTitleLabel() As String
            Get
                Return "Save"
            End Get
        End Property

        Friend ReadOnly Property OpenDialogTitleLabel() As String
            Get
                Return "Open"
            End Get
        End Property

        Friend ReadOnly Property FolderDialogTitleLabel() As String
            Get
                Return "Select folder"
            End Get
        End Property

        Friend ReadOnly Property SaveCubeMessageTitleCaption() As String
            Get
                Return "Save cube"
            End Get
        End Property

        Friend ReadOnly Property SaveNewCubeFileQuestion() As String
            Get
                Return "Do you want to save the cube?"
            End Get
        End Property

        Friend ReadOnly Property FileNotFoundTitle() As String
            Get
                Return "File not found"
            End Get
        End Property

        ''' <summary>
        ''' This follows the same one-item pattern as ExportingFile:
        ''' String.Format(FileNotFoundMessage, "a") gives "File not found: a".
        ''' </summary>
        Friend ReadOnly Property FileNotFoundMessage() As String
            Get
                Return "File not found: {0}"
            End Get
        End Property

        Friend ReadOnly Property CubifierNotFoundTitle() As String
            Get
                Return "Cubifier not found"
            End Get
        End Property

        Friend ReadOnly Property CubifierNotFoundMessage() As String
            Get
                Return "The cubifier of this file was not found."
            End Get
        End Property

        ''' <summary>
        ''' Localization.EXPORT_FAILED_CAPTION below holds the same words, but the two are separate
        ''' properties, so editing one leaves the other unchanged.
        ''' </summary>
        Friend ReadOnly Property ExportFailedTitle() As String
            Get
                Return "Export failed"
            End Get
        End Property

        ''' <summary>
        ''' {0} follows the colon, and {1} runs straight into the question with no space. The second
        ''' argument alone therefore decides what separates them; with ("disk full",
        ''' Environment.NewLine), the question starts on its own line.
        ''' </summary>
        Friend ReadOnly Property ExportFailedQuestion() As String
            Get
                Return "Export failed: {0}{1}Do you want to copy the error to the clipboard?"
            End Get
        End Property

        Friend ReadOnly Property ExportFailedMessage() As String
            Get
                Return "Export failed."
            End Get
        End Property

        Friend ReadOnly Property StyleEditorTitle() As String
            Get
                Return "Application style"
            End Get
        End Property

        Friend ReadOnly Property NonCommercialLicense() As String
            Get
                Return "Non-commercial license"
            End Get
        End Property

        Friend ReadOnly Property CommercialLicense() As String
            Get
                Return "Commercial license"
            End Get
        End Property

        Friend ReadOnly Property NormalLayer() As String
            Get
                Return "Normal layer"
            End Get
        End Property

        Friend ReadOnly Property OpenCubeFailedTitle() As String
            Get
                Return "Open cube failed"
            End Get
        End Property

        Friend ReadOnly Property OperationInProgressCaption() As String
            Get
                Return "Operation in progress"
            End Get
        End Property

        Friend ReadOnly Property OperationInProgressText() As String
            Get
                Return "An operation is in progress."
            End Get
        End Property

        Friend ReadOnly Property StepCurrent() As String
            Get
                Return "Current"
            End Get
        End Property

        Friend ReadOnly Property StepDone() As String
            Get
                Return "Done"
            End Get
        End Property

        Friend ReadOnly Property WorkspaceBusyCreateModel() As String
            Get
                Return "The workspace is busy: the model cannot be created now."
            End Get
        End Property

        Friend ReadOnly Property WorkspaceBusyImportModel() As String
            Get
                Return "The workspace is busy: the model cannot be imported now."
            End Get
        End Property

        Friend ReadOnly Property WorkspaceBusyTitle() As String
            Get
                Return "Workspace busy"
            End Get
        End Property

        ''' <summary>
        ''' Global.My.Resources.SimplebimBackgoundBlack in MyFrame.vb forwards here, so code outside
        ''' these namespaces gets this same image. Every read constructs a new Bitmap, so two reads
        ''' never return the same object, and each result is disposable on its own.
        ''' </summary>
        Friend ReadOnly Property SimplebimBackgoundBlack() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' Like the image above, each status panel and tool image is a new 16 x 16 bitmap on every
        ''' read. With the default 32-bit ARGB format, its pixels start fully transparent.
        ''' </summary>
        Friend ReadOnly Property StatusPanelImage11() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StatusPanelImage12() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StatusPanelImage13() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ToolLargeImage1() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ToolSmallImage1() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ToolSmallImage2() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

    End Module

End Namespace

' The export/import texts BuiltInFunctions.ImportWorker reads as Localization.X (Imports ...Core): plain words
' made from their names, with the format items its String.Format calls fill.
Namespace Global.Belritro.Simplebim.Developer.Core.Localization

    ''' <summary>
    ''' VB promotes a module's members to its namespace, which is how the Localization.X reads
    ''' resolve without naming FrameTexts.
    ''' </summary>
    Friend Module FrameTexts

        ''' <summary>
        ''' There are three format items, in order. With ("a", 2, 5), String.Format gives "Exporting
        ''' file a (2 of 5)", and a call with fewer than three arguments throws FormatException.
        ''' </summary>
        Friend ReadOnly Property EXPORT_FILE_PROGRESS() As String
            Get
                Return "Exporting file {0} ({1} of {2})"
            End Get
        End Property

        ''' <summary>
        ''' The text ends with a colon and a space, so an appended message follows directly: "Import
        ''' failed: " &amp; "bad header".
        ''' </summary>
        Friend ReadOnly Property IMPORT_FAILED() As String
            Get
                Return "Import failed: "
            End Get
        End Property

        Friend ReadOnly Property EXPORT_FAILED_CAPTION() As String
            Get
                Return "Export failed"
            End Get
        End Property

        ''' <summary>
        ''' {1} and {2} are adjacent with nothing between them, and the question follows {2}
        ''' directly. The caller's second and third arguments therefore supply all spacing between
        ''' the message and the question, and three arguments are needed here, against the two that
        ''' ExportFailedQuestion takes.
        ''' </summary>
        Friend ReadOnly Property EXPORT_FAILED_COPY_QUESTION() As String
            Get
                Return "Export failed: {0}{1}{2}Copy the message to the clipboard?"
            End Get
        End Property

    End Module

End Namespace
