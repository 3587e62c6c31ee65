Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class BuiltInFunctions

#Region "Event Handler Delegates"

        ''' <summary>
        ''' Delegat für den Event, der ausgelöst wird, wenn das Öffnen eines Cubes abgeschlossen ist.
        ''' </summary>
        ''' <param name="sender">Die herausgebende Instanz.</param>
        ''' <param name="e">Die Eventargumente.</param>
        Public Delegate Sub CubeOpenCompletedEventHandler(ByVal sender As BuiltInFunctions, ByVal e As EventArgs)

        ''' <summary>
        ''' Delegat für den Event, der ausgelöst wird, wenn der Export einer Modelldatei abgeschlossen ist.
        ''' </summary>
        ''' <param name="sender">Die herausgebende Instanz.</param>
        ''' <param name="e">Die Eventargumente.</param>
        Public Delegate Sub ModelFileExportCompletedEventHandler(ByVal sender As BuiltInFunctions, ByVal e As ModelFileExportCompletedEventArgs)

        ''' <summary>
        ''' Delegat für den Event, der ausgelöst wird, wenn der Import einer Modelldatei abgeschlossen ist.
        ''' </summary>
        ''' <param name="sender">Die herausgebende Instanz.</param>
        ''' <param name="e">Die Eventargumente.</param>
        Public Delegate Sub ModelFileImportCompletedEventHandler(ByVal sender As BuiltInFunctions, ByVal e As ModelFileImportCompletedEventArgs)

#End Region

    End Class

#Region "Application Styling Configuration Class"

    ''' <summary>
    ''' Konfigurationsklasse für Einstellungen in Bezug auf das Anwendungs-Styling
    ''' </summary>
    ''' <remarks>
    ''' Diese Klasse wird für die spätere Serialisierung herangezogen.<para/>
    ''' Die Klasse ist inkompatibel zur vorherigen Version.
    ''' </remarks>
    Public Class ApplicationStylingConfiguration

        ''' <summary>
        ''' Declaring this Friend constructor stops Visual Basic from generating a Public
        ''' parameterless one, so only code in this assembly can create instances, while other
        ''' assemblies can still read and set the properties of an existing one. The property
        ''' initializers run as part of this constructor, so every new instance starts with styling
        ''' switched off, ColorScheme.Default, Nothing for the three style strings and an empty
        ''' MultipleStyleLibraries list. That list property is read-only, so the list itself is
        ''' never replaced and callers can only add or remove entries.
        ''' </summary>
        Friend Sub New()
        End Sub

#Region "Public Properties"

        ''' <summary>
        ''' Flag, welches angibt, ob das Styling von Anwendungen verwendet wird.
        ''' </summary>
        Public Property UseApplicationStyling As Boolean = False

        ''' <summary>
        ''' Die aktuelle Styling-Bibliothek
        ''' </summary>
        Public Property StyleLibrary As String

        ''' <summary>
        ''' Verwendete Stylingbibliotheken
        ''' </summary>
        Public ReadOnly Property MultipleStyleLibraries As List(Of StyleLibraryInfo) =
            New List(Of StyleLibraryInfo)

        ''' <summary>
        ''' Die Aktualisierung des Stylings auf Anwendungsebene muss erst vorgenommen werden.Dazu ist dieses Flag da...
        ''' </summary>
        Public Property EnableRuntimeStyling As Boolean = False

        ''' <summary>
        ''' Das Stylingschema bei Verwendung von mehreren Stylingbibliotheken
        ''' </summary>
        Public Property ColorScheme As ColorScheme = ColorScheme.Default

        ''' <summary>
        ''' Frame Style
        ''' </summary>
        Public Property FrameStyle As String

        ''' <summary>
        ''' Workspace style
        ''' </summary>
        Public Property WorkspaceStyle As String


#End Region

    End Class

#End Region

#Region "License Configuration Class"

    ''' <summary>
    ''' Konfigurationsklasse für Einstellungen in Bezug auf die Lizenz
    ''' </summary>
    ''' <remarks>
    ''' Diese Klasse wird für die spätere Serialisierung herangezogen.<para/>
    ''' Die Klasse ist inkompatibel zur vorherigen Version.
    ''' </remarks>
    Public Class LicenseConfiguration

        ''' <summary>
        ''' Friend keeps instance creation inside this assembly, and removing this constructor would
        ''' bring back an implicit Public one. A new instance holds Nothing in every text property,
        ''' including LicenseKey, and False in all four flags. The release-licence option and both
        ''' borrow controls therefore stay switched off until something sets them.
        ''' </summary>
        Friend Sub New()
        End Sub

#Region "Public Properties"

        ''' <summary>
        ''' Die Art, des Lizenztyps
        ''' </summary>
        Public Property LicenseType As String

        ''' <summary>
        ''' Der Name des Lizenzhalters, der ein Software Stück licensiert haben kann.
        ''' </summary>
        Public Property LicenseHolderName As String

        ''' <summary>
        ''' Die Firma des Lizenzhalters.
        ''' </summary>
        Public Property LicenseHolderCompany As String

        ''' <summary>
        ''' Die E-Mail des Lizenzhalters.
        ''' </summary>
        Public Property LicenseHolderEMail As String

        ''' <summary>
        ''' Die Telefonnummer des Lizenzhalters.
        ''' </summary>
        Public Property LicenseHolderPhone As String

        ''' <summary>
        ''' Der Lizenzschlüssel der Software
        ''' </summary>
        Public Property LicenseKey As String

        ''' <summary>
        ''' Die Software kann zusätzliche Informationen enthalten.
        ''' </summary>
        Public Property AdditionalLicenseInfo As String

        ''' <summary>
        ''' Flag, welches angibt, ob das Freigeben der Lizenz angeboten werden soll.
        ''' </summary>
        Public Property AllowReleaseLicense As Boolean = False

        ''' <summary>
        ''' Die Beschriftung, welche zur Freigabe der Lizenz genutzt wird.
        ''' </summary>
        Public Property ReleaseLicenseCaption As String

        ''' <summary>
        ''' Der Warntext, welche zur Freigabe der Lizenz angegeben wird.
        ''' </summary>
        Public Property ReleaseLicenseMessage As String

        ''' <summary>
        ''' Flag, welches angibt, ob das Checkout einer Netzwerklizenz angeboten wird.
        ''' </summary>
        Public Property ShowBorrowLicenseButton As Boolean = False

        ''' <summary>
        ''' Flag, welches angibt, ob das Checkout einer Netzwerklizenz angeboten wird.
        ''' </summary>
        Public Property ShowBorrowLicenseCheckbox As Boolean = False

        ''' <summary>
        ''' Flag, welches angibt, ob die Netzwerklizenz geborgt ist.
        ''' </summary>
        Public Property NetworkLicenseIsBorrowed As Boolean = False

#End Region

    End Class

#End Region

#Region "Log Configuration Class"

    ''' <summary>
    ''' Konfigurationsklasse für Einstellungen in Bezug auf die Protokollierung
    ''' </summary>
    ''' <remarks>
    ''' Diese Klasse wird für die spätere Serialisierung herangezogen.<para/>
    ''' Die Klasse ist inkompatibel zur vorherigen Version.
    ''' </remarks>
    Public Class LogConfiguration

        ''' <summary>
        ''' Friend keeps instance creation inside this assembly, and removing this constructor would
        ''' bring back an implicit Public one. Its initializers switch logging on for palette,
        ''' ribbon and module-configuration events, but leave WorkspaceEvents off, so a fresh
        ''' instance logs three of the four event groups.
        ''' </summary>
        Friend Sub New()
        End Sub

#Region "Public Properties"

        ''' <summary>
        ''' Flag, welches angibt, ob Ereignisse, welche sich auf die Quick-Access Palette beziehen protokolliert werden sollen.
        ''' </summary>
        Public Property PaletteEvents As Boolean = True

        ''' <summary>
        ''' Flag, welches angibt, ob Ereignisse, welche sich auf die Ribbon-Bar beziehen protokolliert werden sollen.
        ''' </summary>
        Public Property RibbonEvents As Boolean = True

        ''' <summary>
        ''' Flag, welches angibt, ob Ereignisse, welche sich auf das Laden von Modulkonfigurationen beziehen protokolliert werden sollen.
        ''' </summary>
        Public Property ModuleConfigurations As Boolean = True

        ''' <summary>
        ''' Flag, welches angibt, ob Ereignisse, welche sich auf Arbeitsbereiche beziehen protokolliert werden sollen.
        ''' </summary>
        Public Property WorkspaceEvents As Boolean = False

#End Region

    End Class

#End Region


End Namespace
