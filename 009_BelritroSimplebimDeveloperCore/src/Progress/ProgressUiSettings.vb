
' Choices for whether a progress dialog appears, whether it appears immediately or after a delay,
' and whether it stays on top.
Namespace Progress
Public Enum ProgressUiSettings
    NoDialog
    DelayedDialog
    DelayedDialogAlwaysOnTop
    ImmediateDialog
    ImmediateDialogAlwaysOnTop
End Enum
End Namespace
