Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ''' <summary>
    ''' Converts a key written in one key format into another, as TryGetIFC4Key and TryGetIFC2x3Key
    ''' call it: a format is a fixed prefix followed by its {n} parts (a bare prefix such as "IFC:"
    ''' is a format of its own). A key that starts with the prefix of fromFormat gets the prefix of
    ''' toFormat in its place, its parts kept as they are; any other key returns False and leaves
    ''' result unchanged.
    ''' </summary>
    Private Shared Function TryGetKey(key As String, fromFormat As String, toFormat As String, ByRef result As String) As Boolean
        Dim fromPrefix As String = GetKeyPrefix(fromFormat)
        If Not key.StartsWith(fromPrefix, StringComparison.Ordinal) OrElse key.Length = fromPrefix.Length Then Return False
        result = GetKeyPrefix(toFormat) & key.Substring(fromPrefix.Length)
        Return True
    End Function

    ''' <summary>
    ''' The parts of a key written in a key format (TryGetIFC2x3NaturalLanguageIdentity reads the
    ''' entity and attribute of "IFC:NL:{0}.{1}"): the text after the prefix, split at the fixed
    ''' text that stands between the format's {n} parts.
    ''' </summary>
    Private Shared Function SplitString(key As String, prefix As String, format As String) As String()
        Dim rest As String = key.Substring(prefix.Length)
        Dim delimiters = System.Text.RegularExpressions.Regex.Split(format.Substring(GetKeyPrefix(format).Length), "\{\d+\}")
        Dim separators As New List(Of String)
        For Each delimiter In delimiters
            If delimiter.Length > 0 Then separators.Add(delimiter)
        Next
        If separators.Count = 0 Then Return {rest}
        Return rest.Split(separators.ToArray(), StringSplitOptions.None)
    End Function

    Private Shared Function GetKeyPrefix(format As String) As String
        Dim index As Integer = format.IndexOf("{"c)
        Return If(index < 0, format, format.Substring(0, index))
    End Function

End Class
End Namespace
