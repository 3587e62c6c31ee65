Namespace Belritro.simplebim.Developer.Desktop.Frame
''' <summary>
''' Enthält alle Informationen, die Enthalten sein müssen, um eine <see cref="T:Belritro.simplebim.Developer.Core.License"/> in der Applikation anzupassen.
''' </summary>
Public Class LicenseConfiguration

	''' <summary>
	''' Erstellt eine neue Instanz der <see cref="LicenseConfiguration"/>-Klasse.
	''' </summary>
	Friend Sub New()
	End Sub

	''' <summary>
	''' Ruft die Lizenzart ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Lizenzart.</returns>
	Public Property LicenseType As String

	''' <summary>
	''' Ruft den Namen des Lizenznehmers ab oder legt ihn fest.
	''' </summary>
	''' <returns>Der Name des Lizenznehmers.</returns>
	Public Property LicenseHolderName As String

	''' <summary>
	''' Ruft die Organisation oder Firma des Lizenznehmers ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Organisation bzw. Firma des Lizenznehmers.</returns>
	Public Property LicenseHolderCompany As String

	''' <summary>
	''' Ruft die Email-Adresse des Lizenznehmers ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Email-Adresse des Lizenznehmers.</returns>
	Public Property LicenseHolderEMail As String

	''' <summary>
	''' Ruft die Telefonnummer des Lizenznehmers ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Telefonnummer des Lizenznehmers.</returns>
	Public Property LicenseHolderPhone As String

	''' <summary>
	''' Ruft den Lizenzschlüssel ab oder legt ihn fest.
	''' </summary>
	''' <returns>Der Lizenzschlüssel.</returns>
	Public Property LicenseKey As String

	''' <summary>
	''' Ruft ergänzende Informationen zur Lizenz ab oder legt sie fest.
	''' </summary>
	''' <returns>Ergänzende Informationen.</returns>
	Public Property AdditionalLicenseInfo As String

	''' <summary>
	''' Ruft ab, ob Netzwerklizenzen freigebbar sind, oder legt fest, ob diese freigebbar sein sollen.
	''' </summary>
	''' <returns>True, wenn Lizenzen freigebbar sind, sonst False.</returns>
	Public Property AllowReleaseLicense As Boolean

	''' <summary>
	''' Ruft die Bezeichnung für einen Button zur Freigabe der Lizenz ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Bezeichnung des Release-Buttons.</returns>
	Public Property ReleaseLicenseCaption As String

	''' <summary>
	''' Ruft die Nachricht, die beim Versuch eine Lizenz freizugeben angezeigt werden soll, ab oder legt sie fest.
	''' </summary>
	''' <returns>Die Nachricht beim Freigeben der Lizenz.</returns>
	Public Property ReleaseLicenseMessage As String

	''' <summary>
	''' Ruft ab, ob ein Button zum Ausleihen einer Lizenz angezeigt werden soll, oder legt fest, ob dieser angezeigt werden soll.
	''' </summary>
	''' <returns>True, wenn der Button angezeigt werden soll, sonst False.</returns>
	Public Property ShowBorrowLicenseButton As Boolean

	''' <summary>
	''' Ruft ab, ob eine Checkbox zur Auswahl der Ausleihdauer angezeigt werden soll, oder legt fest, ob diese angezeigt werden soll.
	''' </summary>
	''' <returns>True, wenn die Checkbox angezeigt werden soll, sonst False.</returns>
	Public Property ShowBorrowLicenseCheckbox As Boolean

	''' <summary>
	''' Ruft ab, ob die Lizenz ausgeliehen wurde, oder legt fest, ob diese ausgeliehen wurde.
	''' </summary>
	''' <returns>True, wenn die Lizenz ausgeliehen wurde, sonst False.</returns>
	Public Property NetworkLicenseIsBorrowed As Boolean

End Class
End Namespace
