' Models a two-state ribbon button whose caption and image follow its on/off state. The
' constructor passes key, text and tooltip to the base class. Initialize then stores the caption,
' size, both bitmaps and the starting state without raising ToggleChanged. After that, writes to
' IsOn update the state and raise ToggleChanged only when the value differs.
Imports JalroNia.Core.Libraries.DC

Namespace Ribbon
Partial Public Class RibbonToggleButton
    Inherits RibbonToolBase

    Private _Caption As String
    Private _ButtonSize As RibbonButtonSize
    Private _Image As Drawing.Bitmap
    Private _ImageAlternative As Drawing.Bitmap

    Public Sub New(key As String, text As String, toolTipText As String, size As RibbonButtonSize, bmp As Drawing.Bitmap, bmpAlternative As Drawing.Bitmap, initialIsOn As Boolean, description As String)
        MyBase.New(key, text, toolTipText)
        Me.Description = description
        Initialize(text, size, bmp, bmpAlternative, initialIsOn)
    End Sub

    Private Sub Initialize(text As String, size As RibbonButtonSize, bmp As Drawing.Bitmap, bmpAlternative As Drawing.Bitmap, initialIsOn As Boolean)
        _Caption = text
        _ButtonSize = size
        _Image = bmp
        _ImageAlternative = bmpAlternative
        _IsOn = initialIsOn
    End Sub

    Public Overrides ReadOnly Property CaptionResolved As String
        Get
            ' When on, the base class Caption is returned; when off, the text passed to the
            ' constructor is returned.
            If _IsOn Then
                Return Caption
            Else
                Return _Caption
            End If
        End Get
    End Property

    Public ReadOnly Property ButtonSize As RibbonButtonSize
        Get
            Return _ButtonSize
        End Get
    End Property

    Public ReadOnly Property Image As Drawing.Bitmap
        Get
            ' The first bitmap shows while on and the alternative while off, so passing
            ' initialIsOn False starts with bmpAlternative.
            If _IsOn Then
                Return _Image
            Else
                Return _ImageAlternative
            End If
        End Get
    End Property

    Private _IsOn As Boolean
    Private _isSettingValueInternal As Boolean
    Public Property IsOn As Boolean
        Get
            Return _IsOn
        End Get
        Set
            ' A write made from inside a ToggleChanged handler is dropped entirely: the state
            ' stays as the outer write set it, and no further event follows.
            If _isSettingValueInternal Then Return
            _isSettingValueInternal = True
            If Value <> _IsOn Then
                _IsOn = Value
                RaiseEvent ToggleChanged(Me, New EventArgs())
            End If
            _isSettingValueInternal = False
        End Set
    End Property

    Public Event ToggleChanged(sender As RibbonToggleButton, e As EventArgs)

    ''' <summary>
    ''' The handler the 3D palette keeps (WithEvents) for its visualization toggle buttons; written
    ''' from that one field, which asks nothing more of it.
    ''' </summary>
    Public Class RibbonToggleButtonPressedEventHandler
    End Class
End Class
End Namespace
