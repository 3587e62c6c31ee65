Namespace Workspace

    ''' <summary>
    ''' Enumerator of workspace status.
    ''' </summary>
    ''' <remarks>
    ''' Types correspond to workspace canvas status.
    ''' </remarks>
    Public Enum WorkspaceStatus

        ''' <summary>
        ''' workspace is in instantiated state.
        ''' This is the state of the workspace directly after the constructor.
        ''' The workspace has now to be initialized with the InitializeWorkspace method.
        ''' </summary>
        None                          ' workspace is not initialized yet

        ''' <summary>
        ''' None is declared first without a number, so it is 0, and the numbering continues without
        ''' gaps from Initializing = 1.
        ''' </summary>
        Initializing = 1               ' workspace calls InitializeWorkspace

        Initialized = 2                ' InitializeWorkspace is finished and the workspace is ready for use

        StartupCanvasOpening = 3       ' workspace startup canvas is opening

        StartupCanvasOpen = 4          ' workspace startup canvas is open (default user interface displayed)

        StartupCanvasClosing = 5       ' workspace startup canvas is closing

        StartupCanvasFailed = 6        ' workspace startup canvas could not be created or opened

        StartupCanvasClosed = 7        ' workspace startup canvas is closed

        ProgressCanvasOpening = 8      ' workspace progress canvas is opening

        ProgressCanvasOpen = 9         ' workspace progress canvas is open (progress user interface displayed)

        ProgressCanvasClosing = 10     ' workspace progress canvas is closing

        ProgressCanvasClosed = 11      ' workspace progress canvas is closed

        ''' <summary>
        ''' WorkspaceOpen (12) is numbered below WorkspaceOpening (13), so numeric order is not
        ''' life-cycle order. Compare statuses by equality, not with less-than or greater-than.
        ''' </summary>
        WorkspaceOpen = 12             ' default user interface of the workspace is displayed

        WorkspaceOpening = 13          ' the workspace is opening

        WorkspaceClosing = 14          ' the workspace is closing

        WorkspaceClosed = 15           ' the workspace is closed

        WorkspaceCanceling = 16        ' the workspace is canceling

        WorkspaceCanceled = 17         ' the workspace is canceled

    End Enum
End Namespace
