Imports App.Crypto.Core

Namespace App.Crypto.Keys
Friend Class TripleDesKeyProvider
    Inherits CryptoTransformBase

    ''' <summary>
    ''' The empty body adds nothing, because the base constructor has already filled the key and IV.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' TripleDES takes a 24-byte key and an IV of one 8-byte block, and these arrays are used for
    ''' every encrypt and decrypt call on the instance.
    ''' </summary>
    Protected Overrides Sub InitializeKeys()
        ' Placeholder key material (24-byte key, 8-byte IV).
        _key = {
            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0
        }
        _iv = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    End Sub

End Class
End Namespace
