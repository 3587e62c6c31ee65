Namespace Settings
''' <summary>
''' Represents the different modes to encrypt a setting value.
''' </summary>
''' <remarks></remarks>
Public Enum EncryptionType As Byte
    ''' <summary>
    ''' Not encrypted.
    ''' </summary>
    ''' <remarks></remarks>
    NotEncrypted = 1

    ''' <summary>
    ''' Encrypted using a global key.
    ''' </summary>
    ''' <remarks></remarks>
    Encrypted = 2

    ''' <summary>
    ''' Encrypted using a user-specific key.
    ''' </summary>
    ''' <remarks></remarks>
    UserEncrypted = 3

    ''' <summary>
    ''' Default of strings stored without an encryption argument; written as plain text.
    ''' </summary>
    AES = 4
End Enum
End Namespace
