Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace App.Crypto.Core
''' <summary>
''' Derived classes supply the key and IV through InitializeKeys. Every stream and string method
''' passes through EncryptBytes or DecryptBytes, which build a new TripleDES transform from those
''' two fields on each call.
''' </summary>
Friend MustInherit Class CryptoTransformBase

    Protected _key As Byte()
    Protected _iv As Byte()

    ''' <summary>
    ''' InitializeKeys runs here, before any derived constructor body, so _key and _iv are set
    ''' before any method can be called. An override therefore cannot depend on fields that its own
    ''' constructor sets.
    ''' </summary>
    Protected Sub New()
        InitializeKeys()
    End Sub

    Protected MustOverride Sub InitializeKeys()

    ''' <summary>
    ''' ToArray copies the whole buffer whatever the current Position is, and the returned stream
    ''' starts at position 0.
    ''' </summary>
    Friend Function Encrypt(ByVal stream As MemoryStream) As MemoryStream
        Dim bt As Byte() = stream.ToArray()
        Dim final As Byte() = EncryptBytes(bt)
        Dim sm As New MemoryStream(final)
        Return sm
    End Function

    ''' <summary>
    ''' The text is UTF-8 encoded before encryption and the ciphertext is returned as Base64;
    ''' DecryptString undoes both steps in reverse order.
    ''' </summary>
    Friend Function EncryptString(ByVal data As String) As String
        Dim b As Byte() = New UTF8Encoding().GetBytes(data)
        Return Convert.ToBase64String(EncryptBytes(b))
    End Function

    Friend Function EncryptBytes(ByVal Bytes As Byte()) As Byte()
        Dim EncrptKey As ICryptoTransform
        EncrptKey = New TripleDESCryptoServiceProvider().CreateEncryptor(_key, _iv)
        Dim memoryStream As New MemoryStream()
        Dim cryptoStream As New CryptoStream(memoryStream, EncrptKey, CryptoStreamMode.Write)
        cryptoStream.Write(Bytes, 0, Bytes.Length)
        ' FlushFinalBlock writes the padded last block, and without it memoryStream would lack the
        ' tail. With the default PKCS7 padding, 5 input bytes give 8 bytes of output and 8 give
        ' 16.
        cryptoStream.FlushFinalBlock()
        memoryStream.Position = 0
        ' The upper bound is Length - 1, so the array holds exactly Length bytes; for example, 16
        ' gives indices 0 to 15.
        Dim encrypted(CInt(memoryStream.Length) - 1) As Byte
        memoryStream.Read(encrypted, 0, CInt(memoryStream.Length))
        cryptoStream.Close()
        Return encrypted
    End Function

    Friend Function Decrypt(ByVal stream As MemoryStream) As MemoryStream
        Dim bt As Byte() = stream.ToArray()
        Dim final As Byte() = DecryptBytes(bt)
        Dim sm As New MemoryStream(final)
        Return sm
    End Function

    Friend Function DecryptString(ByVal data As String) As String
        Dim b As Byte() = Convert.FromBase64String(data)
        Dim final As Byte() = DecryptBytes(b)
        Return New UTF8Encoding().GetString(final)
    End Function

    ''' <summary>
    ''' Works like EncryptBytes but uses a decryptor. A wrong key or IV, or damaged input, makes
    ''' FlushFinalBlock throw CryptographicException when it finds invalid padding.
    ''' </summary>
    Friend Function DecryptBytes(ByVal Bytes As Byte()) As Byte()
        Dim EncrptKey As ICryptoTransform
        EncrptKey = New TripleDESCryptoServiceProvider().CreateDecryptor(_key, _iv)
        Dim memoryStream As New MemoryStream()
        Dim cryptoStream As New CryptoStream(memoryStream, EncrptKey, CryptoStreamMode.Write)
        cryptoStream.Write(Bytes, 0, Bytes.Length)
        cryptoStream.FlushFinalBlock()
        memoryStream.Position = 0
        Dim encrypted(CInt(memoryStream.Length - 1)) As Byte
        memoryStream.Read(encrypted, 0, CInt(memoryStream.Length))
        cryptoStream.Close()
        Return encrypted
    End Function

End Class
End Namespace
