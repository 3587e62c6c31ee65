' Holds a ribbon tool's selected color and raises ColorChanged when a different color is assigned,
' suppressing nested notifications from handlers.
Namespace Ribbon

    Public Class RibbonColorPicker
        Inherits RibbonToolBase

        Sub New(key As String, caption As String)
            MyBase.New(key, caption)
        End Sub

        Sub New(key As String, caption As String, toolTipText As String)
            MyBase.New(key, caption, toolTipText)
        End Sub

        Private _Color As System.Drawing.Color

        Public Property Color As System.Drawing.Color
            Get
                Return _Color
            End Get
            Set(value As System.Drawing.Color)
                ' An equal color skips both the assignment and the event.
                If value = _Color Then Exit Property

                _Color = value

                RaiseColorChanged()

            End Set
        End Property

        Event ColorChanged(sender As RibbonColorPicker, e As EventArgs)

        Private _ColorChangedRaised As Boolean

        Private Sub RaiseColorChanged()
            ' If a handler assigns another color, the field still updates, but no second event
            ' fires while the first one is running.
            If _ColorChangedRaised Then Exit Sub

            _ColorChangedRaised = True
            RaiseEvent ColorChanged(Me, EventArgs.Empty)
            _ColorChangedRaised = False
        End Sub

    End Class
End Namespace
