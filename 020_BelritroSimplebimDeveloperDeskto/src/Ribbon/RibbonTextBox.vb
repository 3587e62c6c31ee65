' Models a ribbon text box whose text and masking state are reported through events. Text writes
' are normalized and deduplicated before TextChanged fires. A non-blank PasswordChar turns masking
' on, while setting MaskText raises MaskTextChanged with the current password character.
Imports JalroNia.Core.Libraries.DC

Namespace Ribbon
Public Class RibbonTextBox
    Inherits RibbonToolBase

    Private _Text As String

        Public Sub New(key As String, caption As String)
            MyBase.New(key, caption)
        End Sub

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty
            ' VB string equality treats Nothing as empty, so on a fresh instance, setting an empty
            ' string matches the unset field and returns without storing anything or raising the
            ' event.
            If value = _Text Then Return
            _Text = value
            OnTextChanged()
        End Set
    End Property

    Public Property InitialWidth As Integer

    Private isSettingValueInternal As Boolean

    Private Sub OnTextChanged()
        ' A handler that sets Text again still stores the new value, but no second TextChanged is
        ' raised while the first one is running.
        If isSettingValueInternal Then Return
        isSettingValueInternal = True

        RaiseEvent TextChanged(Me, New EventArgs())

        isSettingValueInternal = False
    End Sub

    Public Event TextChanged(sender As RibbonTextBox, e As EventArgs)

    Private _PasswordChar As String
    Public Property PasswordChar As String
        Get
            Return _PasswordChar
        End Get
        Set(value As String)
            _PasswordChar = value
            ' This writes the backing field rather than MaskText, so no MaskTextChanged is raised
            ' here. For example, " " turns masking off silently.
            _MaskText = Not String.IsNullOrWhiteSpace(_PasswordChar)
        End Set
    End Property

    Private _MaskText As Boolean
    Public Property MaskText As Boolean
        Get
            Return _MaskText
        End Get
        Set
            _MaskText = Value
            RaiseEvent MaskTextChanged(Me, New RibbonTextBoxMaskTextChangedEventArgs(Value, PasswordChar))

        End Set
    End Property

    Public Event MaskTextChanged(sender As RibbonTextBox, e As RibbonTextBoxMaskTextChangedEventArgs)

End Class

Public Class RibbonTextBoxMaskTextChangedEventArgs

    Friend Sub New(isMasked As Boolean, passwordChar As String)
        Me.Value = isMasked
        Me.PasswordCharacter = passwordChar
    End Sub

    Public ReadOnly Property Value As Boolean
    Public ReadOnly Property PasswordCharacter As String

End Class
End Namespace
