' Stand-in for the control vendor's status bar (see StatusBar.vb): the padding the designer files
' of part 001 set as element margins.
Namespace Infragistics.Win.UltraWinStatusBar
    Partial Public Class UltraStatusBar
        Public Shadows Property Padding As UIElementMargins
            Get
                Return New UIElementMargins(MyBase.Padding.Left, MyBase.Padding.Top, MyBase.Padding.Right, MyBase.Padding.Bottom)
            End Get
            Set(v As UIElementMargins)
                MyBase.Padding = New Padding(v.Left, v.Top, v.Right, v.Bottom)
            End Set
        End Property
    End Class
End Namespace
