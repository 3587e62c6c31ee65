Imports System.Drawing

Namespace Belritro.simplebim.Developer.Desktop.Frame
''' <summary>
''' Holds display data for one platform extension; the Friend constructor means only this assembly
''' creates instances.
''' </summary>
Public Class PlatformExtension

	Friend Sub New()
	End Sub

	''' <summary>
	''' Ruft den Namen ab oder legt ihn fest.
	''' </summary>
	''' <returns>Der Name.</returns>
	Public Property Name As String

	''' <summary>
	''' Ruft die Version ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Version.</returns>
	Public Property Version As String

	''' <summary>
	''' Ruft das Bild ab oder legt es fest.
	''' </summary>
	''' <returns>Das Bild.</returns>
	Public Property Image As Image

	''' <summary>
	''' Ruft die Url ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Url.</returns>
	Public Property Url As String

End Class
End Namespace
