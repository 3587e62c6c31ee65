' Holds status bar settings: two visibility flags and three optional tool slots.
Imports Belritro.Simplebim.Developer.Desktop.StatusBar

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Public Class StatusBarConfiguration

        Friend Sub New()

            MyBase.New()

            ' Both flags start True rather than the Boolean default False, so both stay on unless
            ' a caller clears them.
            Me._ShowModelView = True
            Me._ShowWorkspace = True

        End Sub

        Public Property ShowModelView As Boolean

        Public Property ShowWorkspace As Boolean

        ''' <summary>
        ''' Tool slots are Nothing until assigned.
        ''' </summary>
        Public Property Tool1 As StatusBarToolBase

        Public Property Tool2 As StatusBarToolBase

        Public Property Tool3 As StatusBarToolBase

    End Class

End Namespace
