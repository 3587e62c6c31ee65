Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

#Region "Crypting algorithms"

''' <summary>
''' Keeps the TripleDES key and IV and offers byte, string and MemoryStream overloads of Encrypt and
''' Decrypt, all passing through the byte-array versions; subclasses decide only how key and iv are
''' filled.
''' </summary>
Friend MustInherit Class CrypticBase
    Protected key() As Byte
    Protected iv() As Byte
    Protected MustOverride Sub SetKeys()
    Protected Overridable Sub SetKeys(ByVal password As String)
    End Sub

    ''' <summary>
    ''' SetKeys runs inside the base constructor, before any derived constructor body, so an
    ''' override must fill key and iv from its own arguments alone.
    ''' </summary>
    Sub New()
        SetKeys()
    End Sub
    ''' <summary>
    ''' Unless overridden, the password overload does nothing, which leaves key and iv Nothing.
    ''' </summary>
    Sub New(ByVal password As String)
        SetKeys(password)
    End Sub

    ''' <summary>
    ''' ToArray copies the whole stream whatever its Position is; the result is a new stream
    ''' positioned at 0.
    ''' </summary>
    Friend Function Encrypt(ByVal stream As MemoryStream) As MemoryStream
        Dim arr = stream.ToArray()
        Dim encarr = Encrypt(arr)
        Dim res As New MemoryStream(encarr)
        Return res
    End Function
    ''' <summary>
    ''' The text is encoded as UTF-8 and the cipher bytes are returned as Base64, which
    ''' Decrypt(String) reverses.
    ''' </summary>
    Friend Function Encrypt(ByVal plainText As String) As String
        Dim bytestobeencrypted() As Byte = (New UTF8Encoding).GetBytes(plainText)
        Return Convert.ToBase64String(Encrypt(bytestobeencrypted))
    End Function
    Friend Function Encrypt(ByVal inputBytes() As Byte) As Byte()
        Dim DESencrypt As ICryptoTransform
        Dim objStream As MemoryStream
        ' With the provider's default CBC mode and PKCS7 padding, output is rounded up to the next
        ' multiple of 8: 5 input bytes become 8, and 8 become 16.
        DESencrypt = (New TripleDESCryptoServiceProvider).CreateEncryptor(key, iv)
        objStream = New MemoryStream
        Dim cStream As New CryptoStream(objStream, DESencrypt, CryptoStreamMode.Write)
        cStream.Write(inputBytes, 0, inputBytes.Length)
        ' FlushFinalBlock writes the padded last block; reading before it would lose the final 8
        ' bytes.
        cStream.FlushFinalBlock()
        objStream.Position = 0
        Dim encr(objStream.Length - 1) As Byte
        objStream.Read(encr, 0, objStream.Length)
        cStream.Close()
        Return encr
    End Function
    Friend Function Decrypt(ByVal encryptedStream As MemoryStream) As MemoryStream
        Dim arr = encryptedStream.ToArray()
        Dim decarr = Decrypt(arr)
        Dim res As New MemoryStream(decarr)
        Return res
    End Function
    Friend Function Decrypt(ByVal encryptedString As String) As String
        Dim bytestobedecrypted() As Byte = Convert.FromBase64String(encryptedString)
        Dim decrypted() As Byte = Decrypt(bytestobedecrypted)
        Return (New UTF8Encoding).GetString(decrypted)
    End Function
    Friend Function Decrypt(ByVal encryptedbytes() As Byte) As Byte()
        Dim DESdecrypt As ICryptoTransform
        Dim Strstream As MemoryStream
        DESdecrypt = (New TripleDESCryptoServiceProvider).CreateDecryptor(key, iv)
        Strstream = New MemoryStream
        Dim cStream As New CryptoStream(Strstream, DESdecrypt, CryptoStreamMode.Write)
        cStream.Write(encryptedbytes, 0, encryptedbytes.Length)
        ' On decryption the final flush checks and strips the padding, so the result has the
        ' original length; input not produced with the same key and iv usually fails here.
        cStream.FlushFinalBlock()
        Strstream.Position = 0
        Dim decr(Strstream.Length - 1) As Byte
        Strstream.Read(decr, 0, Strstream.Length)
        cStream.Close()
        Return decr
    End Function
End Class

#End Region
