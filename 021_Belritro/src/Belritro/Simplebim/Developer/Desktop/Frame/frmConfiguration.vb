' Holds desktop frame settings: a help-menu image for the ribbon, status bar visibility flags and
' up to three status bar tools, and a named style library path.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Belritro.simplebim.Developer.Desktop.Frame

Public Class RibbonOverride

    Public Property HelpMenuImage As Image

    ''' <summary>
    ''' Friend constructors restrict creation to this assembly, though callers elsewhere can still
    ''' set properties.
    ''' </summary>
    Friend Sub New()
    End Sub

End Class

Public Class StatusBarConfiguration

    ''' <summary>
    ''' Both flags start True, so each item shows unless cleared.
    ''' </summary>
    Public Property ShowModelView As Boolean = True
    Public Property ShowWorkspace As Boolean = True

    Public Property Tool1 As StatusBar.StatusBarToolBase
    Public Property Tool2 As StatusBar.StatusBarToolBase
    Public Property Tool3 As StatusBar.StatusBarToolBase

    Friend Sub New()
    End Sub

End Class

Public Class StyleLibraryInfo

    Public Property Name As String
    Public Property Path As String

    Friend Sub New(name As String, path As String)
        Me.Name = name
        Me.Path = path
    End Sub

End Class

End Namespace
