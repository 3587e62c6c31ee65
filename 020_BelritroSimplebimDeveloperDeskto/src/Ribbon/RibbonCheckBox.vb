' Wraps a boolean ribbon tool state and raises CheckedChanged only when that state actually
' changes, whether set through the property or the private helper.
Namespace Ribbon
    Public Class RibbonCheckBox
        Inherits RibbonToolBase

        Public Event CheckedChanged(sender As RibbonCheckBox, e As EventArgs)

        Private _Checked As Boolean

        Public Sub New(key As String, caption As String)
            MyBase.New(key, caption)
        End Sub


        Private Sub SetChecked(value As Boolean)
            Checked = value
        End Sub

        Public Property [Checked] As Boolean
            Get
                Return _Checked
            End Get
            Set(value As Boolean)
                ' Assigning the current value again does nothing, so handlers see only real
                ' transitions such as False to True.
                If _Checked <> value Then
                    _Checked = value

                    RaiseEvent CheckedChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

    End Class
End Namespace
