Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Serialization

Namespace Settings.Xml

    ''' <summary>
    ''' Specialized XmlValueBase wrapping a String
    ''' </summary>
    ''' <remarks></remarks>
    Public Class StringValue
        Inherits XmlValueBase

#Region "PROPERTIES"

        ''' <summary>
        ''' Value holds plain text, or, when Type is "SECURE", the Base64 text of the TripleDES
        ''' cipher bytes that EncodeString produces.
        ''' </summary>
        <XmlAttribute(AttributeName:="Value")>
        Public Value As String

        ''' <summary>
        ''' Type selects how DecodedValue reads Value: Nothing, or any text other than "BASE64" and
        ''' "SECURE", returns Value unchanged.
        ''' </summary>
        <XmlAttribute(AttributeName:="Type")>
        Public Type As String

        ''' <summary>
        ''' The value, decoded according to its Type.
        ''' </summary>
        Friend ReadOnly Property DecodedValue() As String
            Get
                If Me.Type IsNot Nothing Then
                    Select Case Me.Type
                        ' This path runs DecodeBase64 without calling DecodeValue first, so it
                        ' decrypts with whatever bytes loc_key and loc_vector already hold; any
                        ' exception yields String.Empty.
                        Case "BASE64"
                            Try
                                Return Me.DecodeBase64(Me.Value)

                            Catch ex As Exception
                                Return String.Empty
                            End Try

                        Case "SECURE"
                            Try
                                ' The key and vector are filled from the current user name before
                                ' decrypting, so a value stored under another user name can fail
                                ' to decrypt, and the Catch turns that into String.Empty.
                                Me.DecodeValue()

                                Return Me.DecodeBase64(Me.Value)

                            Catch ex As Exception
                                Return String.Empty
                            End Try

                        Case Else
                            Return Me.Value

                    End Select

                Else
                    Return Me.Value

                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns True if the Value contains text other than white space; False otherwise.
        ''' </summary>
        Public Function ShouldSerializeValue() As Boolean
            ' XmlSerializer calls this by naming convention, so a Value that is Nothing or only
            ' white space is left out of the XML.
            Return Not String.IsNullOrWhiteSpace(Me.Value)
        End Function

        ''' <summary>
        ''' Returns True if the Type is set; False otherwise.
        ''' </summary>
        Public Function ShouldSerializeType() As Boolean
            ' A plain value is written without a Type attribute, so it reads back with Type
            ' Nothing and DecodedValue returns Value as is.
            Return Me.Type IsNot Nothing
        End Function

#End Region

        Friend Sub New(value As SettingsStringValue)
            Me.Name = value.Name
            Me.Value = value.Value
            If value.Encryption = EncryptionType.UserEncrypted Then
                ' DecodeValue must run before EncodeString, because EncodeString reads loc_key and
                ' loc_vector; any other Encryption setting keeps plain text and a Type of Nothing.
                Me.DecodeValue()
                Me.Type = "SECURE"
                Me.Value = Me.EncodeString(value.Value)
            End If
        End Sub

#Region "PRIVATE FIELDS"

        ''' <summary>
        ''' The key has 24 bytes (indices 0 to 23), the TripleDES key size, and the vector has 8
        ''' bytes, the cipher's block size; DecodeValue fills both.
        ''' </summary>
        Private ReadOnly loc_key(23) As Byte
        Private ReadOnly loc_vector(7) As Byte

#End Region

#Region "PRIVATE METHODS"

        Private Sub DecodeValue()
            Dim x As Integer

            ' Lower-casing makes the key independent of the user name's casing, and UTF-16 gives
            ' two bytes per character, so a 12-character name fills all 24 key bytes.
            Dim longUserName As String = Environment.UserName.ToLowerInvariant()
            Dim longUserNameBytes As Byte() = Encoding.Unicode.GetBytes(longUserName)
            For x = 0 To 23 Step 1
                ' A short name sets only the leading key bytes: "bob" gives 6 bytes and sets
                ' loc_key(0) to loc_key(5).
                If longUserNameBytes.Length >= x + 1 Then
                    Me.loc_key(x) = longUserNameBytes(x)
                End If

            Next

            For x = 0 To 7 Step 1
                ' Vector byte x is set only when there are at least x+24 bytes and is taken from
                ' index x+23, so a 16-character name (32 bytes) fills all eight vector bytes from
                ' indices 23 to 30.
                If longUserNameBytes.Length >= x + 24 Then
                    Me.loc_vector(x) = longUserNameBytes(x + 23)
                End If

            Next

        End Sub

        Private Function EncodeString(value As String) As String
            Dim stringBytes() As Byte = Encoding.UTF8.GetBytes(value)

            'Create TripleDES Object
            Dim tripleDESServiceProvider = New TripleDESCryptoServiceProvider()

            'Create Encrypter
            Dim encrypter As ICryptoTransform = tripleDESServiceProvider.CreateEncryptor(Me.loc_key, Me.loc_vector)

            'Create Streams For Encryption
            Dim encryptollUsingMemoryStream As New MemoryStream
            Dim encryptollUsingCryptoStream = New CryptoStream(encryptollUsingMemoryStream, encrypter, CryptoStreamMode.Write)

            'Write to Memory stream
            encryptollUsingCryptoStream.Write(stringBytes, 0, stringBytes.Length)
            ' FlushFinalBlock writes the padded last block; without it the memory stream would
            ' miss the final cipher bytes.
            encryptollUsingCryptoStream.FlushFinalBlock()

            'Set Memory Stream Position to 0
            encryptollUsingMemoryStream.Position = 0
            ' The array matches the padded cipher length, so 5 UTF-8 bytes become 8 cipher bytes.
            Dim cipherTextBytes(CInt(encryptollUsingMemoryStream.Length - 1)) As Byte
            encryptollUsingMemoryStream.Read(cipherTextBytes, 0, CInt(encryptollUsingMemoryStream.Length))
            encryptollUsingCryptoStream.Close()

            'Convert to string
            Return Convert.ToBase64String(cipherTextBytes)
        End Function

        ''' <summary>
        ''' Decodes the Base64 text and then decrypts it; Convert.FromBase64String throws on
        ''' malformed text, and DecodedValue catches that.
        ''' </summary>
        Private Function DecodeBase64(value As String) As String

            'Encoding
            Dim plainTextBytes As Byte() = Convert.FromBase64String(value)

            Dim utf8EncodingHuman = New UTF8Encoding()

            Dim tripleDESServiceProviderHuman = New TripleDESCryptoServiceProvider()
            Dim decryptorHuman = tripleDESServiceProviderHuman.CreateDecryptor(Me.loc_key, Me.loc_vector)
            Dim decryptUsingMemoryStream = New MemoryStream
            Dim decryptUsingCryptoStream = New CryptoStream(decryptUsingMemoryStream, decryptorHuman, CryptoStreamMode.Write)

            'Write to Memory stream
            decryptUsingCryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
            decryptUsingCryptoStream.FlushFinalBlock()

            'Set Memory Stream Position to 0
            decryptUsingMemoryStream.Position = 0
            Dim cipherTextBytes(CInt(decryptUsingMemoryStream.Length - 1)) As Byte
            decryptUsingMemoryStream.Read(cipherTextBytes, 0, CInt(decryptUsingMemoryStream.Length))
            decryptUsingCryptoStream.Close()

            ' UTF-8 matches the encoding EncodeString used, so the original text comes back.
            Return utf8EncodingHuman.GetString(cipherTextBytes)
        End Function

#End Region

    End Class

End Namespace
