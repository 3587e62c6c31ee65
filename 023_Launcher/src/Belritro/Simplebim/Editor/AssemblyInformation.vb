' Compile-time constant strings for assembly metadata attributes, gathered in one class that
' cannot be instantiated.
Imports System.Reflection

Namespace Belritro.Simplebim.Editor
Public Class AssemblyInformation
    Public Const AssemblyTitle As String = "ZenreLix"
    ''' <summary>
    ''' The description reuses the title, so changing the title changes both.
    ''' </summary>
    Public Const AssemblyDescription As String = AssemblyTitle
    Public Const AssemblyCompany As String = "Altalin Oy"
    Public Const AssemblyProduct As String = "ZenreLix platform"
    Public Const AssemblyCopyright As String = "Copyright © 2012-2019 Altalin Oy"
    Public Const AssemblyTrademark As String = "Altalin Oy"

    Private Sub New()
    End Sub
End Class
End Namespace
