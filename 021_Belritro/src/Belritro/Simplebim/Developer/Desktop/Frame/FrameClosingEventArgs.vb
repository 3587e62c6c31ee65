Option Strict On

Namespace Belritro.Simplebim.Developer.Desktop.Frame

''' <summary>
''' Defines a class for providing data for the frame closing event.
''' </summary>
Public Class FrameClosingEventArgs
    Inherits EventArgs

    Public Sub New(closeReason As CloseReason, canCancel As Boolean, ByRef cancel As Boolean)
        _closeReason = closeReason
        _canCancel = canCancel
        ' Only the value of cancel at construction is copied. Setting Cancel later never writes
        ' back to the caller's variable, so the raiser has to read Cancel after the handlers run.
        _cancel = cancel
    End Sub

    ''' <summary>
    ''' Gets the close reason.
    ''' </summary>
    Public ReadOnly Property CloseReason As CloseReason
        Get
            Return _closeReason
        End Get
    End Property
    Private _closeReason As CloseReason

    ''' <summary>
    ''' Gets indication whether the closing operation can be cancelled.
    ''' </summary>
    Public ReadOnly Property CanCancel As Boolean
        Get
            Return _canCancel
        End Get
    End Property
    Private _canCancel As Boolean

    ''' <summary>
    ''' Gets/Sets whether the closing operation is cancelled.
    ''' </summary>
    Public Property Cancel As Boolean
        Get
            Return _cancel
        End Get
        Set(value As Boolean)
            ' The value is stored whether or not CanCancel is True.
            _cancel = value
        End Set
    End Property
    Private _cancel As Boolean

End Class

End Namespace
