' The key holders that part 023 names and no file declares, written like PrimaryKeyProfile: the
' TripleDES key and IV that decrypt the branding record (EmbeddedDataHolder, read by
' LoadVersionInfo) and that encrypt and decrypt the licence validator's handshake and answer
' (CryptoKeyHolder, ResourceDataHolder). The key material is hidden and is not written here: each
' holder keeps zero placeholder bytes (a 24-byte key, an 8-byte IV).
Imports App.Crypto.Core

Namespace CryptoSetup
    Friend Class CryptoKeyHolder
        Inherits CryptoTransformBase

        Protected Overrides Sub InitializeKeys()
            Me._key = New Byte(23) {}
            Me._iv = New Byte(7) {}
        End Sub
    End Class
End Namespace

Namespace ResourceArrays
    Friend Class ResourceDataHolder
        Inherits CryptoTransformBase

        Protected Overrides Sub InitializeKeys()
            Me._key = New Byte(23) {}
            Me._iv = New Byte(7) {}
        End Sub
    End Class
End Namespace

Namespace EmbeddedResources
    Friend Class EmbeddedDataHolder
        Inherits CryptoTransformBase

        Protected Overrides Sub InitializeKeys()
            Me._key = New Byte(23) {}
            Me._iv = New Byte(7) {}
        End Sub
    End Class
End Namespace
