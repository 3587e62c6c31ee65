Namespace Belritro.simplebim.Developer.Desktop.Frame
''' <summary>
''' Stellt Eigenschaften zur Konfiguration der Meldungen zur Verfügung, die die Anwendung mitloggen soll.
''' </summary>
Public Class LogConfiguration

	''' <summary>
	''' Erstellt eine neue LogConfiguration-Instanz.
	''' </summary>
	Friend Sub New()
	End Sub

	''' <summary>
	''' Ruft den Log-Modus für Ereignisse ab oder legt ihn fest. Mit True werden Ereignisse, die von Paletten ausgelöst werden, mitgeloggt, sonst nicht.
	''' </summary>
	Public Property PaletteEvents As Boolean

	''' <summary>
	''' Ruft den Log-Modus für Ereignisse ab oder legt ihn fest. Mit True werden Ereignisse, die vom <see cref="T:Belritro.simplebim.Developer.Desktop.Common.Ribbon"/> ausgelöst werden, mitgeloggt, sonst nicht.
	''' </summary>
	Public Property RibbonEvents As Boolean

	''' <summary>
	''' Ruft den Log-Modus für Ereignisse ab oder legt ihn fest. Mit True werden Ereignisse, die von Modulkonfigurationen ausgelöst werden, mitgeloggt, sonst nicht.
	''' </summary>
	Public Property ModuleConfigurations As Boolean

	''' <summary>
	''' Ruft den Log-Modus für Ereignisse ab oder legt ihn fest. Mit True werden Ereignisse, die vom <see cref="T:Belritro.simplebim.Developer.Desktop.Common.WorkspaceManager"/> ausgelöst werden, mitgeloggt, sonst nicht.
	''' </summary>
	Public Property WorkspaceEvents As Boolean

End Class
End Namespace
