' Holds a set of configuration entries keyed by string, each an item with a key and an optional
' text value, and converts that set to and from one flat text form. In that form, entries are
' joined by "=", a key is split from its value by ":", and any ":", "=" or ";" inside a key or
' value is written in brackets. The string constructor parses this form and ToString writes it, so
' the two are inverses for ordinary input. Every change goes through the Add, Remove and Clear
' members here, which raise the matching events. The typed Add overloads and TryGet methods encode
' and decode numbers, colours and lists as plain text values.
Imports System.Collections.ObjectModel

Public Class ModuleConfiguration
    Inherits KeyedCollection(Of String, ModuleConfigurationItem)
    ''' <summary>
    ''' A value equal to this marker is never stored by Override; Override removes the key from this
    ''' configuration instead.
    ''' </summary>
    Public Const CONFVALUE_REMOVE_KEY As String = "[REMOVE_KEY]"

#Region "Events"
    Public Event ItemAdded(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
    Public Event ItemRemoved(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
    Public Event ItemValueChanged(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
    Public Event ItemsCleared(ByVal sender As ModuleConfiguration, ByVal e As EventArgs)
#End Region

#Region "Implementing KeyedCollection"
    ''' <summary>
    ''' No comparer is passed to the base class, so keys are matched ordinally and case-sensitively
    ''' ("Size" and "size" are different entries).
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal item As ModuleConfigurationItem) As String
        Return item.Key
    End Function
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Parses the text form written by ToString; for example, "a:1=b" gives the entries (a, "1")
    ''' and (b, ""). The variable j holds the index of the last separator, so each token starts at j
    ''' + 1, except the first one, which starts at 0. An empty key reaches Add(key, value), which
    ''' throws ArgumentException; this happens with an empty config string or with two "=" side by
    ''' side.
    ''' </summary>
    Public Sub New(ByVal config As String)
        Dim l As List(Of Tuple(Of String, String))
        Dim key As String
        Dim value As String
        Dim s As String
        Dim i As Integer
        Dim j As Integer
        Dim isKey As Boolean

        i = 0
        l = New List(Of Tuple(Of String, String))
        isKey = True
        j = 0
        key = String.Empty
        value = String.Empty

        Do While i < config.Length
            s = config.Substring(i, 1)
            ' Any three-character "[x]" group is stepped over whole, so the character inside it
            ' can never act as a separator. xlate restores the character later.
            If s = "[" AndAlso i + 2 < config.Length AndAlso config.Substring(i + 2, 1) = "]" Then
                '-- escaped character as xlateback writes it ("[:]"), skip it together with the brackets
                i += 3
            ElseIf isKey AndAlso s = ":" Then
                '-- end of key, value follows
                If j = 0 Then
                    key = config.Substring(j, i - j)
                Else
                    key = config.Substring(j + 1, i - j - 1)
                End If
                j = i
                value = String.Empty
                i += 1
                isKey = False
            ElseIf s = "=" Then
                If isKey Then
                    '-- key without value
                    If j = 0 Then
                        key = config.Substring(j, i - j)
                    Else
                        key = config.Substring(j + 1, i - j - 1)
                    End If
                    j = i
                    value = String.Empty
                    i += 1
                    isKey = True
                    l.Add(New Tuple(Of String, String)(key, value))
                    key = String.Empty
                Else
                    '-- push parsed key/value pair
                    value = config.Substring(j + 1, i - j - 1)
                    j = i
                    i += 1
                    isKey = True
                    l.Add(New Tuple(Of String, String)(key, value))
                    key = String.Empty
                    value = String.Empty
                End If
            Else
                i += 1
            End If
        Loop

        ' The last token has no "=" after it, so it is flushed here. Whether it becomes a key-only
        ' entry or the value of the pending key depends on the state the loop ended in.
        If isKey Then
            If j = 0 Then
                key = config.Substring(j, i - j)
            Else
                key = config.Substring(j + 1, i - j - 1)
            End If
            l.Add(New Tuple(Of String, String)(key, String.Empty))
        Else
            value = config.Substring(j + 1, i - j - 1)
            l.Add(New Tuple(Of String, String)(key, value))
        End If

        ' Unescaping happens only after splitting, so escaped separators stay inside their token.
        For Each tuple In l
            Me.Add(xlate(tuple.Item1), xlate(tuple.Item2))
        Next
    End Sub
#End Region

#Region "XLATE Methods"
    ''' <summary>
    ''' Reverses xlateback. Each replacement outputs only its own character, so the order of the
    ''' Replace calls does not change the result.
    ''' </summary>
    Private Function xlate(ByVal value As String) As String
        Return value.Replace("[:]", ":").Replace("[=]", "=").Replace("[;]", ";")
    End Function

    Private Function xlateback(ByVal value As String) As String
        Return value.Replace(";", "[;]").Replace("=", "[=]").Replace(":", "[:]")
    End Function
#End Region

#Region "Collection Management"
    ''' <summary>
    ''' Trims the text, then chooses a form. Blank text gives an empty key. Text that is only ":" or
    ''' starts with ":" is passed whole as the key. Text such as "a::" (trailing colons only) gives
    ''' key "a". Otherwise the text is split at the first colon and both sides are trimmed, so "
    ''' port : 80 " becomes (port, "80").
    ''' </summary>
    Public Shared Function ParseItemFromString(ByVal item As String) As ModuleConfigurationItem
        Dim result As ModuleConfigurationItem
        Dim key As String, value As String

        If String.IsNullOrWhiteSpace(item) Then
            result = New ModuleConfigurationItem(String.Empty)
        Else
            item = item.Trim()
            If item = ":" Then
                result = New ModuleConfigurationItem(item)
            ElseIf item.StartsWith(":") Then
                result = New ModuleConfigurationItem(item)
            ElseIf item.EndsWith(":") AndAlso Not item.TrimEnd(":"c).Contains(":") Then
                result = New ModuleConfigurationItem(item.TrimEnd(":"c))
            ElseIf item.Contains(":") Then
                key = item.Substring(0, item.IndexOf(":", StringComparison.Ordinal))
                value = item.Substring(item.IndexOf(":", StringComparison.Ordinal) + 1)
                result = New ModuleConfigurationItem(key.Trim(), value.Trim())
            Else
                result = New ModuleConfigurationItem(item)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' This hides Collection(Of T).Clear, which cannot be overridden. Calls made through a
    ''' base-type reference therefore skip the event, and clearing an empty collection raises
    ''' nothing.
    ''' </summary>
    Public Sub Clear()
        If Me.Count > 0 Then
            MyBase.Clear()

            RaiseEvent ItemsCleared(Me, New EventArgs)
        End If
    End Sub

    Public Function Remove(ByVal key As String) As Boolean
        If MyBase.Contains(key) Then
            ' The item is fetched before removal so that the event can report it.
            Dim item As ModuleConfigurationItem = Me(key)
            MyBase.Remove(key)

            RaiseEvent ItemRemoved(Me, New ModuleConfigurationItemEventArgs(item))

            Return True
        Else
            Return False
        End If
    End Function

    Public Shadows Function Contains(ByVal key As String) As Boolean
        Return MyBase.Contains(key)
    End Function

    Public Shadows Function Contains(ByVal key As String, value As String) As Boolean
        Return Me.Contains(key, value, True)
    End Function

    Public Shadows Function Contains(ByVal key As String, value As String, caseSensitive As Boolean) As Boolean
        Dim result As Boolean
        If Me.Contains(key) Then
            If caseSensitive Then
                result = Me(key).Value = value
            Else
                result = Me(key).Value.Equals(value, StringComparison.OrdinalIgnoreCase)
            End If
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns False for a Nothing or blank key, a missing key, or an empty value. In each of these
    ''' cases the ByRef value is left unchanged. The blank check also keeps Nothing from reaching
    ''' the base Contains, which rejects a null key.
    ''' </summary>
    Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean
        Dim str As String = Nothing
        If String.IsNullOrWhiteSpace(key) Then
            Return False
        Else
            If Me.Contains(key) Then
                str = Me.Item(key).Value
            Else
                Return False
            End If
            If String.IsNullOrEmpty(str) Then
                Return False
            Else
                value = str
                Return True
            End If
        End If
    End Function

    Public Function TryGetIntegerValue(ByVal key As String, ByRef value As Integer) As Boolean
        Dim s As String = String.Empty
        Dim i As Integer

        If TryGetValue(key, s) Then
            ' Integer.TryParse uses the current culture. If the text does not parse, the caller's
            ' value is left as it was.
            If Integer.TryParse(s, i) Then
                value = i
                Return True
            End If
        End If

        Return False
    End Function

    Public Function TryGetDoubleValue(ByVal key As String, ByRef value As Double) As Boolean
        Dim s As String = String.Empty
        Dim d As Double

        If Me.TryGetValue(key, s) Then
            If Application.TryGetDoubleFromString(s, d) Then
                value = d
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function TryGetRgbValue(ByVal key As String, ByRef value As Drawing.Color) As Boolean
        Dim s As String = String.Empty
        If Not Me.TryGetValue(key, s) Then
            Return False
        End If

        Return Application.TryGetArgbValue(s, value)
    End Function

    Public Function TryGetStringListValue(ByVal key As String, ByRef value As List(Of String)) As Boolean
        Return Me.TryGetStringListValue(key, "=", value)
    End Function

    ''' <summary>
    ''' Split receives the separator as a character array, so it splits on any one of its
    ''' characters. With the default "=", the value "x=y=z" gives x, y and z. A value with no
    ''' separator gives a single-element list.
    ''' </summary>
    Public Function TryGetStringListValue(ByVal key As String, separator As String, ByRef value As List(Of String)) As Boolean
        Dim s As String = String.Empty
        If Not Me.TryGetValue(key, s) Then
            Return False
        Else
            value = New List(Of String)
            If s.Contains(separator) Then
                value.AddRange(s.Split(separator.ToCharArray))
            Else
                value.Add(s)
            End If
            Return True
        End If
    End Function
#End Region

#Region "ModuleConfiguration Methods"
    ''' <summary>
    ''' Clearing first raises ItemsCleared on a non-empty target. Each entry is then added as a new
    ''' item, so the two collections do not share item objects.
    ''' </summary>
    Public Sub Copy(ByVal target As ModuleConfiguration)
        If target Is Nothing Then
            Throw New ArgumentNullException("Target configuration is null")
        Else
            target.Clear()

            For Each item As ModuleConfigurationItem In Me.Items
                target.Add(item.Key, item.Value)
            Next
        End If
    End Sub

    Public Sub Copy(ByVal target As ModuleConfiguration, ByVal prefix As String)
        If target Is Nothing Then
            Throw New ArgumentNullException("Target configuration is null")
        ElseIf String.IsNullOrEmpty(prefix) Then
            Throw New ArgumentException("Prefix cannot be empty", "prefix")
        Else
            target.Clear()

            For Each item As ModuleConfigurationItem In Me.Items
                ' The prefix is cut from each matching key, so with prefix "grid." the key
                ' "grid.size" becomes "size". A key equal to the prefix leaves an empty key, and
                ' Add rejects it with ArgumentException.
                If item.Key.StartsWith(prefix) Then
                    target.Add(item.Key.Substring(prefix.Length), item.Value)
                End If
            Next
        End If
    End Sub

    Public Sub Override(ByVal overrideWith As ModuleConfiguration)
        If overrideWith Is Nothing Then
            Throw New ArgumentNullException("Configuration to override with is null")
        Else
            For Each item As ModuleConfigurationItem In overrideWith.Items
                If item.Value <> CONFVALUE_REMOVE_KEY Then
                    ' Goes through Add(item), so an existing key only has its value changed. A new
                    ' key gets the very item object from overrideWith, which is then shared by
                    ' both collections.
                    Me.Add(item)
                Else
                    Me.Remove(item.Key)
                End If
            Next
        End If
    End Sub

    Public Function AsReadOnly() As ReadOnlyModuleConfiguration
        Return New ReadOnlyModuleConfiguration(Me)
    End Function
#End Region

    Public Overloads Sub Add(item As ModuleConfigurationItem)
        If item IsNot Nothing Then
            If Contains(item.Key) Then
                ' An equal value changes nothing and raises no event. On a change, the stored item
                ' is updated in place, but the event arguments carry the incoming item.
                If Me.Item(item.Key).Value <> item.Value Then
                    Me.Item(item.Key).SetValue(item.Value)
                    RaiseEvent ItemValueChanged(Me, New ModuleConfigurationItemEventArgs(item))
                End If
            Else
                MyBase.Add(item)

                RaiseEvent ItemAdded(Me, New ModuleConfigurationItemEventArgs(item))
            End If
        Else
            Throw New ArgumentNullException("item")
        End If
    End Sub

    Public Overloads Sub Add(key As String)
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentException("Cannot add item with no key", "key")
        Else
            Add(New ModuleConfigurationItem(key))
        End If
    End Sub

    Public Overloads Sub Add(key As String, value As String)
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentException("Cannot add item with no key", "key")
        End If

        ' A Nothing value is stored as an empty string.
        If value Is Nothing Then
            value = String.Empty
        End If

        Add(New ModuleConfigurationItem(key, value))
    End Sub

    Public Overloads Sub Add(key As String, value As IEnumerable(Of String))
        Add(key, "=", value)
    End Sub

    ''' <summary>
    ''' The separator is added only once v is non-empty, so leading empty strings add no separator:
    ''' {"", "b"} joins to "b". An empty sequence stores an empty value, and Nothing adds no entry
    ''' at all.
    ''' </summary>
    Public Overloads Sub Add(key As String, separator As String, value As IEnumerable(Of String))
        Dim v As String = String.Empty
        If value IsNot Nothing Then
            For Each str As String In value
                If Not String.IsNullOrEmpty(v) Then v &= separator
                v &= str
            Next

            Add(key, v)
        End If
    End Sub

    Public Overloads Sub Add(key As String, value As Double)
        Add(key, Application.EncodeDoubleAsStringInvariantCulture(value))
    End Sub

    ''' <summary>
    ''' Only red, green and blue are written, so alpha is lost: FromArgb(128, 10, 20, 30) is stored
    ''' as "10;20;30". ToString later writes each ";" as "[;]".
    ''' </summary>
    Public Overloads Sub Add(key As String, value As Drawing.Color)
        Add(key, String.Format("{0};{1};{2}", value.R, value.G, value.B))
    End Sub

    Public Sub ParseAndAdd(item As String)
        Add(ModuleConfiguration.ParseItemFromString(item))
    End Sub

    ''' <summary>
    ''' Entries are joined by "="; a key with no value gets no ":". For example, (a, "1") and (b, no
    ''' value) give "a:1=b", which the string constructor reads back as the same two keys.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        Dim prepend As Boolean = False

        For Each item As ModuleConfigurationItem In Me
            If prepend Then
                sb.Append("=")
            Else
                prepend = True
            End If

            sb.Append(xlateback(item.Key))
            If item.HasValue Then
                sb.Append(":")
                sb.Append(xlateback(item.Value))
            End If
        Next

        Return sb.ToString
    End Function
End Class
