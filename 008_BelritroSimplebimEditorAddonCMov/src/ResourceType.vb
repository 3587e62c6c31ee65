' Holds a resource type's name, description and color, using default reference equality, unlike
' Resource.
Namespace Belritro.Simplebim.Editor.Addon.CMovie
Public Class ResourceType
    Public Property Name As String
    Public Property Description As String
    Public Property Color As Color

    Public Sub New(name As String, description As String, color As Color)
        Me.Name = name
        Me.Description = description
        Me.Color = color
    End Sub
End Class
End Namespace
