Namespace Belritro.Simplebim.Editor.Addon.CMovie
''' <summary>
''' Equals and GetHashCode are not overridden, so instances compare by reference.
''' </summary>
Public Class ResourceType
    Public Property Name As String
    Public Property Description As String
    Public Property Color As Color
End Class
End Namespace
