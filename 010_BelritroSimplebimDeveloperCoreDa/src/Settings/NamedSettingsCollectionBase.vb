' Keeps settings blobs under unique names in a dictionary and serializes them as a section: an
' Int32 entry count, then for each entry its name string, an Int32 byte length and that many
' bytes. The reader constructor and Save mirror this layout, so a collection that is saved and
' reloaded holds the same names. Every lookup, add and remove rejects null, empty or whitespace
' names.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace Settings
    ' ReSharper disable once UnusedType.Global
    Public MustInherit Class NamedSettingsCollectionBase
        Implements IEnumerable(Of NamedSettings)

        Friend Sub New()
            settingsByName = New Dictionary(Of String, NamedSettings)(1)
        End Sub


        ''' <summary>
        ''' Reads entries in stream order through AddOrReplace, so a repeated name keeps the last
        ''' value: a count of 2 with two entries named "A" leaves Count at 1. A count of zero or
        ''' less runs no iterations, and a blank name throws.
        ''' </summary>
        Friend Sub New(reader As StreamSectionReader)
            Me.New()

            Dim valueLength As Integer
            Dim name As String
            Dim value As Byte()
            Dim cValue As Integer
            Dim iValue As Integer

            cValue = reader.ReadInt32()
            For iValue = 1 To cValue
                name = reader.ReadString()
                valueLength = reader.ReadInt32()
                value = reader.ReadBytes(valueLength)

                AddOrReplace(name, New StandaloneSettings(value))
            Next iValue
        End Sub


        ''' <summary>
        ''' Writes Count before the entries, then each entry's bytes prefixed by their length, which
        ''' is the layout the reader constructor expects.
        ''' </summary>
        Friend Sub Save(writer As StreamSectionWriter)
            writer.Write(Me.Count)
            For Each item As NamedSettings In Me
                writer.WriteString(item.Name)
                Dim bytes As Byte() = item.Settings.AsByteArray()
                writer.Write(bytes.Length)
                writer.Write(bytes)
            Next item
        End Sub

        Default Public ReadOnly Property Item(name As String) As NamedSettings
            Get
                ' Unlike the dictionary indexer, a missing name raises ArgumentException rather
                ' than KeyNotFoundException, and a blank name raises ArgumentNullException even
                ' when it is not Nothing.
                If (String.IsNullOrWhiteSpace(name)) Then
                    Throw New ArgumentNullException(NameOf(name))
                End If
                Dim value As NamedSettings = Nothing

                If (settingsByName.TryGetValue(name, value)) Then
                    Return value
                End If
                Throw New ArgumentException(String.Format(My.Resources.NoItemWithKey, NameOf(name), name), NameOf(name))
            End Get
        End Property

        Public Function TryGetValue(name As String, ByRef value As NamedSettings) As Boolean

            ' Throws for a blank name instead of returning False.
            If (String.IsNullOrWhiteSpace(name)) Then
                Throw New ArgumentNullException(NameOf(name))
            End If
            Return (settingsByName.TryGetValue(name, value))
        End Function

        Public ReadOnly Property Contains(name As String) As Boolean
            Get
                If (String.IsNullOrWhiteSpace(name)) Then
                    Throw New ArgumentNullException(NameOf(name))
                End If
                Return settingsByName.ContainsKey(name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return (settingsByName.Count)
            End Get
        End Property

        Public Sub AddOrReplace(name As String, value As StandaloneSettings)

            If (String.IsNullOrWhiteSpace(name)) Then
                Throw New ArgumentNullException(NameOf(name))
            End If
            If (value Is Nothing) Then
                Throw New ArgumentNullException(NameOf(value))
            End If

            ' Replacing wraps the value in a new NamedSettings, so references to the old entry
            ' still see the old settings.
            If (settingsByName.ContainsKey(name)) Then
                settingsByName(name) = New NamedSettings(name, value)
            Else
                settingsByName.Add(name, New NamedSettings(name, value))
            End If

        End Sub

        Public Function Remove(name As String) As Boolean

            If (String.IsNullOrWhiteSpace(name)) Then
                Throw New ArgumentNullException(NameOf(name))
            End If
            Return (settingsByName.Remove(name))
        End Function

        Public Sub Clear()

            settingsByName.Clear()
        End Sub

        ''' <summary>
        ''' Yields entries in the dictionary's value order; changing the collection during
        ''' enumeration invalidates the enumerator.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of NamedSettings) Implements IEnumerable(Of NamedSettings).GetEnumerator
            Return (settingsByName.Values.GetEnumerator())
        End Function

        Private Function GetNonGenericEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return (Me.GetEnumerator())
        End Function

        ''' <summary>
        ''' Keys use the dictionary's default case-sensitive string comparison, so "a" and "A" are
        ''' separate entries.
        ''' </summary>
        Private settingsByName As Dictionary(Of String, NamedSettings)
    End Class
End Namespace
