Namespace Identification

    ''' <summary>
    ''' Provides helper functions.
    ''' </summary>
    Public Class Helper

        ''' <summary>
        ''' The private constructor prevents instances; all members are Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Used to parse the key value from the parameter item.
        ''' </summary>
        ''' <param name="item">Key value string.</param>
        ''' <param name="value">Parsed key value.</param>
        ''' <returns></returns>
        Public Shared Function TryGetKeyValue(ByVal item As String, ByRef value As Integer) As Boolean

            ' Nothing, empty or whitespace-only input returns False without parsing, and value
            ' keeps what the caller passed in.
            If String.IsNullOrWhiteSpace(item) Then
                Return False
            Else
                ' Integer.TryParse sets value to 0 on failure. It accepts signs and surrounding
                ' spaces, so " -5" yields -5 even though such a key is not valid.
                Return Integer.TryParse(item, value)
            End If

        End Function

        ''' <summary>
        ''' Provides the key value as a string.
        ''' </summary>
        ''' <param name="value">Key value.</param>
        ''' <returns></returns>
        Public Shared Function GetKeyValueAsString(ByVal value As Integer) As String
            Return value.ToString
        End Function

        ''' <summary>
        ''' Provides the key value as a string.
        ''' </summary>
        ''' <param name="key">Identification key.</param>
        ''' <returns></returns>
        Public Shared Function GetKeyValueAsString(ByVal key As IIdentificationKey) As String
            ' key must not be Nothing, or reading Value throws.
            Return key.Value.ToString
        End Function

    End Class
End Namespace
