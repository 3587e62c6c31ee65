Namespace Results

    ''' <summary>
    ''' Specifies the type of columns to be hidden from output of the user interface of the result.
    ''' </summary>
    <Flags()>
    Public Enum HiddenColumns As Int32

        ''' <summary>Identifiers:
        ''' the generated unique identifiers for columns.</summary>
        Identities = 2 ^ 0

        ''' <summary>Headers:
        ''' the generated headers for columns.</summary>
        Headers = 2 ^ 1

    End Enum

End Namespace
