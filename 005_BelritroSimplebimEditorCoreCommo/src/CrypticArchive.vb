''' <summary>
''' Supplies a fixed 24-byte TripleDES key and 8-byte IV to CrypticBase through its parameterless
''' constructor.
''' </summary>
Friend Class CrypticArchive
    Inherits CrypticBase

    Protected Overrides Sub SetKeys()
        key = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
        iv = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    End Sub

End Class
