' Holds a colour setting for XML as integers in alpha, red, green, blue order, and turns them back
' into a Color when settings are read.
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports System.Drawing
Imports System.Xml.Serialization

Namespace Settings.Xml
    Public Class ArgbValue : Inherits XmlValueBase

        Friend Sub New()
            MyBase.New()
        End Sub

        <XmlAttribute(AttributeName:="Value")>
        Public Value As List(Of Integer)
        ''' <summary>
        ''' XmlSerializer calls this by name, so a null or empty list leaves the attribute out.
        ''' </summary>
        Public Function ShouldSerializeValue() As Boolean
            Return Value IsNot Nothing AndAlso Value.Count > 0
        End Function

        Friend ReadOnly Property ColorValue As Color
            Get
                ColorValue = Color.Empty
                ' Any count but four yields Color.Empty; {255, 0, 128, 0} gives opaque green.
                If Me.Value IsNot Nothing AndAlso Me.Value.Count = 4 Then
                    ColorValue = Color.FromArgb(Me.Value(0), Me.Value(1), Me.Value(2), Me.Value(3))
                End If
            End Get
        End Property

    End Class
End Namespace
