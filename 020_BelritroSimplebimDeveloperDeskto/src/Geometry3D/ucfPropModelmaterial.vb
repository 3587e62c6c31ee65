' Dialog that lets the user optionally choose a material color and a transparency percentage, each
' gated by its own checkbox. Getters return Color.Empty or Nothing when the box is unchecked,
' setters tick the box, and each checkbox enables or disables its matching control. The OK and
' Cancel buttons record the outcome in _OK and close the form, which callers read through OK.
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Namespace Geometry3D
Friend Class ucfPropModelmaterial

    Private _OK As Boolean

    Private Sub UltraColorPalette3D_ColorChanged(sender As Object, e As Infragistics.Win.UltraColorPalette.ColorChangedEventArgs) Handles UltraColorPalette3D.ColorChanged
    End Sub

    Private Sub ucfPropModelmaterial_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reset on every load, so closing with the window's close box instead of a button also
        ' leaves OK False.
        _OK = False
    End Sub

    Friend Property ColorChecked As Boolean
        Get
            Return Me.uchkColor.Checked
        End Get
        Set(value As Boolean)
            Me.uchkColor.Checked = value
        End Set
    End Property

    Private Sub UltraButtonOK_Click(sender As Object, e As EventArgs) Handles UltraButtonOK.Click
        _OK = True
        Me.Close()
    End Sub

    Private Sub UltraButtonCancel_Click(sender As Object, e As EventArgs) Handles UltraButtonCancel.Click
        _OK = False
        Me.Close()
    End Sub

    Friend Property Color As Color
        Get
            ' Unchecked gives Color.Empty, letting callers tell "no color chosen" apart from any
            ' real color.
            If Not Me.uchkColor.Checked Then Return Color.Empty
            Return Me.UltraColorPalette3D.Color
        End Get
        Set

            Me.UltraColorPalette3D.Color = value
            Me.uchkColor.Checked = True
        End Set
    End Property

    Friend ReadOnly Property TransparencyChecked As Boolean
        Get
            Return Me.uchkTransparency.Checked
        End Get
    End Property

    Friend Property Transparency As Transparency
        Get
            If Me.uchkTransparency.Checked Then
                ' Division by 100 is floating-point here, so a value of 40 yields
                ' Transparency(0.4).
                Return New Transparency(Me.utbTransparency.Value / 100)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Transparency)
            ' Inverse of the getter's scaling: 0.25 becomes 25, and CInt rounds any fractional
            ' remainder.
            Me.utbTransparency.Value = CInt(value.Value * 100)
            Me.uchkTransparency.Checked = True
        End Set
    End Property

    Public ReadOnly Property OK As Boolean
        Get
            Return _OK
        End Get
    End Property

    Private Sub uchkColor_CheckedChanged(sender As Object, e As EventArgs) Handles uchkColor.CheckedChanged
        Me.UltraColorPalette3D.Enabled = Me.uchkColor.Checked
    End Sub

    Private Sub uchkTransparency_CheckedChanged(sender As Object, e As EventArgs) Handles uchkTransparency.CheckedChanged
        Me.utbTransparency.Enabled = Me.uchkTransparency.Checked
    End Sub
End Class
End Namespace
