' Supplies key and IV buffers to CryptoTransformBase by overriding InitializeKeys.
Imports App.Crypto.Core

Namespace PrimaryKeyProfiles
    Friend Class PrimaryKeyProfile
        Inherits CryptoTransformBase

        Protected Overrides Sub InitializeKeys()
            ' A VB array bound is the upper index, so Byte(23) holds 24 bytes and Byte(7) holds 8.
            Me._key = New Byte(23) {}
            Me._iv = New Byte(7) {}
        End Sub
    End Class
End Namespace
