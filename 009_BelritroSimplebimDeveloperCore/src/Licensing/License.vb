Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Licensing

    ''' <summary>
    ''' Licence file object
    ''' </summary>
    Public Class License

        Private ReadOnly _options As Dictionary(Of Integer, Boolean)

        Private ReadOnly _decryptionKey1 As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
        Private ReadOnly _decryptionKey2 As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="result">Enthält das Ergebnis der Lizenz-Gültigkeits-Prüfung.</param>
        ''' <param name="options">Enthält alle Optionen, die vom Lizenz-Modell unterstützt werden.</param>
        ''' <param name="licenseId">Enthält die LicenseId als Text.</param>
        ''' <param name="installId">Enthält die Installations-Id.</param>
        <DebuggerHidden>
        Sub New(ByVal result As LicenseResult,
                ByVal options As Dictionary(Of Integer, Boolean),
                ByVal licenseId As String,
                ByVal installId As String,
                ByVal customerId As Integer,
                ByVal productVersion As Integer,
                ByVal customerName As String,
                ByVal customerMail As String,
                ByVal productName As String,
                ByVal applicationId As Integer,
                ByVal applicationName As String,
                ByVal exeName As String,
                ByVal licenseType As LicenseType,
                ByVal evaluationDays As Integer,
                ByVal expirationDate As Date,
                ByVal extension As String)

            Me.Result = result
            Me._options = options
            Me.LicenseId = licenseId
            Me.CustomerId = customerId
            Me.ProductName = productName
            Me.ProductVersion = productVersion
            Me.IsRevit = 1 = applicationId
            Me.ApplicationName = applicationName
            Me.ExeName = exeName
            Me.LicenseType = licenseType
            Me.EvaluationDays = evaluationDays
            Me.FixedExpirationDate = expirationDate
            Me.Extension = extension

        End Sub

        ''' <summary>
        ''' Reads a licence code. The layout of a decrypted code is in no file of the program, so a
        ''' code that decrypts is refused as CannotParseContent; one that does not, as CannotParseFormat.
        ''' </summary>
        Public Sub New(ByVal licenseCode As String)
            Me._options = New Dictionary(Of Integer, Boolean)
            Try
                Me.Decrypt(licenseCode)
            Catch ex As Exception
                Me.Result = LicenseResult.CannotParseFormat
                Return
            End Try
            Me.Result = LicenseResult.CannotParseContent
        End Sub

#Region " Lizens-Inhalt "

        ''' <summary>
        ''' Gibt das Prüfergebnis.
        ''' </summary>
        Public ReadOnly Property Result As LicenseResult

        ''' <summary>
        ''' Gibt die Lizenz-Id als Text.
        ''' </summary>
        Friend ReadOnly Property LicenseId As String

        ''' <summary>
        ''' Gibt die Kunden-Id.
        ''' </summary>
        Friend ReadOnly Property CustomerId As Integer

        ''' <summary>
        ''' Gibt den Produkt-Namen.
        ''' </summary>
        Public ReadOnly Property ProductName As String

        ''' <summary>
        ''' Gibt die Produkt-Version.
        ''' </summary>
        Friend ReadOnly Property ProductVersion As Integer

        ''' <summary>
        ''' Gibt an, ob die Lizenz für die Revit-Version gilt.
        ''' </summary>
        Friend ReadOnly Property IsRevit As Boolean

        ''' <summary>
        ''' Gibt den Namen (Text) der Anwendung, die in der Lizenz dargestellt wird.
        ''' </summary>
        Public ReadOnly Property ApplicationName As String

        ''' <summary>
        ''' Gibt die Dateil(Namen der exe-Datei.
        ''' </summary>
        Public ReadOnly Property ExeName As String

        ''' <summary>
        ''' Gibt den Typ der Lizenz.
        ''' </summary>
        Public ReadOnly Property LicenseType As LicenseType

        ''' <summary>
        ''' Gibt die Tage, wie lange die Evaluierungs-Lizenz ab dem heutigen Datum gültig ist.
        ''' Dieser Wert gilt nur für die Evaluierungs-Lizenz!
        ''' </summary>
        Public ReadOnly Property EvaluationDays As Integer

        ''' <summary>
        ''' Gibt im Datums-Format, wann die Lizenz abläuft.
        ''' </summary>
        Public ReadOnly Property FixedExpirationDate As Date

        Public ReadOnly Property HasFixedExpirationDate As Boolean
            Get
                Return Me.FixedExpirationDate <> New Date
            End Get
        End Property

        Public ReadOnly Property Expires As Boolean
            Get
                Return Me.ExpiresOn <> New Date
            End Get
        End Property

        Public ReadOnly Property ExpiresOn As Date
            Get
                If Me.HasFixedExpirationDate Then

                    ' Ablauf-Datum zurück geben
                    Return Me.FixedExpirationDate
                ElseIf Me.LicenseType = LicenseType.Evaluation And Me.EvaluationDays > 0 Then

                    ' Datum mit Evaluation Days berechnen und zurück geben
                    Return Now.AddDays(Me.EvaluationDays - 1)
                Else

                    ' Kein Ablauf-Datum in der Lizenz
                    Return New Date
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gibt die Anzahl aller Options wiese: Academic-Modus, etc.
        ''' </summary>
        Public ReadOnly Property OptionCount As Integer
            Get
                Return Me._options.Count
            End Get
        End Property

        ''' <summary>
        ''' Gibt An, ob die Option mit dem Index aktvier ist.
        ''' </summary>
        ''' <param name="index">Index der option.</param>
        ''' <returns>True, falls die Option aktiv ist.</returns>
        Public Function GetOption(ByVal index As Integer) As Boolean
            If Me._options.ContainsKey(index) Then
                Return Me._options(index)
            Else
                Return False
            End If
        End Function

        Public ReadOnly Property IsAcademic As Boolean
            Get
                Return Me.GetOption(0)
            End Get
        End Property

        Public ReadOnly Property HasExtension As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Extension)
            End Get
        End Property

        ''' <summary>
        ''' Gibt einen Text mit der Zusatzinfo.
        ''' </summary>
        Public ReadOnly Property Extension As String

#End Region

        Friend Function Decrypt(ByVal encryptedString As String) As String
            Dim cipherBytes As Byte() = Convert.FromBase64String(encryptedString)
            Dim objUTF8 As New UTF8Encoding
            Dim objDecryptor As ICryptoTransform = New TripleDESCryptoServiceProvider() _
                .CreateDecryptor(_decryptionKey1, _decryptionKey2)
            Dim objMemoryStream As New MemoryStream()
            Dim objCryptoStream As New CryptoStream(objMemoryStream, objDecryptor, CryptoStreamMode.Write)
            objCryptoStream.Write(cipherBytes, 0, cipherBytes.Length)
            objCryptoStream.FlushFinalBlock()
            objMemoryStream.Position = 0
            Dim byPlainTextBytes As Byte() = New Byte(CInt(objMemoryStream.Length() - 1)) {}
            objMemoryStream.Read(byPlainTextBytes, 0, CInt(objMemoryStream.Length))
            objCryptoStream.Close()
            Return objUTF8.GetString(byPlainTextBytes)
        End Function

    End Class

End Namespace
