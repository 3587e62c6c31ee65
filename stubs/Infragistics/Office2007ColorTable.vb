' Stand-in for the control vendor's Office 2007 colour table (see the README, "Stand-ins"): the
' colour scheme and custom base colour the frame picks at load. The stand-in controls draw with Windows Forms' own
' colours, so the choice is only kept.
Namespace Infragistics.Win
    Public Enum Office2007ColorScheme
        Blue
        Black
        Silver
    End Enum

    Public NotInheritable Class Office2007ColorTable
        Private Sub New()
        End Sub
        Public Shared Property ColorScheme As Office2007ColorScheme = Office2007ColorScheme.Blue
        Public Shared Property CustomColorSchemeBaseColor As System.Drawing.Color = System.Drawing.Color.Empty
    End Class
End Namespace
