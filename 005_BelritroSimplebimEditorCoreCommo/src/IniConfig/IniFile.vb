' Holds INI-style configuration in memory as named sections, each holding named keys with string
' values, and moves it to and from text files. IniFile owns a table of IniSection objects keyed by
' trimmed name. Each section owns a table of IniKey objects that point back to their section.
' Renames go through the owning table so that an object's name and its table entry stay in step.
' Load fills the tables line by line, and Save writes them back out. The file-level helpers all
' find or create the section first and then the key.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace IniConfig
Public Class IniFile
    ''' <summary>
    ''' Maps each trimmed section name to its IniSection. A default Hashtable compares keys
    ''' case-sensitively, so "Main" and "main" are separate sections.
    ''' </summary>
    Private sections As Hashtable

    Public Sub New()
        sections = New Hashtable()
    End Sub

    Public Partial Class IniSection
        ''' <summary>
        ''' Each section keeps a reference to its owning file so that ChangeName can re-key itself
        ''' in the file's table. Its own keys table maps trimmed key names to IniKey objects.
        ''' </summary>
        Private parentFile As IniFile
        Private sectionName As String
        Private keys As Hashtable

        Friend Sub New(ByVal parent As IniFile, ByVal name As String)
            parentFile = parent
            sectionName = name
            keys = New Hashtable()
        End Sub

        Public ReadOnly Property GetKeys As ICollection
            Get
                Return keys.Values
            End Get
        End Property

        Friend ReadOnly Property GetName As String
            Get
                Return sectionName
            End Get
        End Property

        ''' <summary>
        ''' Returns the existing key if there is one, so repeated lines with the same name share one
        ''' IniKey and the last value set wins. The name must not be Nothing, because Trim is called
        ''' on it.
        ''' </summary>
        Friend Function GetOrCreateKey(ByVal keyName As String) As IniKey
            Dim key As IniKey
            keyName = keyName.Trim
            key = Nothing
            ' A name that is blank after trimming yields Nothing and is never stored, so callers
            ' must check the result before using it.
            If keyName.Length = 0 Then
                Return key
            End If
            If keys.ContainsKey(keyName) Then
                key = keys(keyName)
            Else
                key = New IniKey(Me, keyName)
                keys(keyName) = key
            End If
            Return key
        End Function

        Friend Function RemoveKey(ByVal keyName As String) As Boolean
            Return RemoveKeyItem(FindKey(keyName))
        End Function

        ''' <summary>
        ''' Removes by the key's own current name, which matches its table entry because
        ''' ChangeKeyName updates both together. Returns False for Nothing.
        ''' </summary>
        Friend Function RemoveKeyItem(ByVal key As IniKey) As Boolean
            If key IsNot Nothing Then
                Try
                    keys.Remove(key.GetName)
                    Return True
                Catch ex As Exception
                    Trace.WriteLine(ex.Message)
                End Try
            End If
            Return False
        End Function

        Friend Function ClearKeys() As Boolean
            keys.Clear()
            Return (keys.Count = 0)
        End Function

        Friend Function FindKey(ByVal keyName As String) As IniKey
            Dim key As IniKey
            keyName = keyName.Trim
            If keys.ContainsKey(keyName) Then
                key = keys(keyName)
            Else
                key = Nothing
            End If
            Return key
        End Function

        ''' <summary>
        ''' Rejects a blank name, and also a name already used by a different section. Renaming a
        ''' section to its own name is allowed and returns True.
        ''' </summary>
        Friend Function ChangeName(ByVal newName As String) As Boolean
            newName = newName.Trim
            If newName.Length = 0 Then
                Return False
            End If
            Dim existing As IniSection = parentFile.FindSection(newName)
            If existing IsNot Me AndAlso existing IsNot Nothing Then
                Return False
            End If
            Try
                ' The old entry is removed before the new one is stored. When the two names are
                ' equal, the same object is simply re-added under that name.
                parentFile.sections.Remove(sectionName)
                parentFile.sections(newName) = Me
                sectionName = newName
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
            Return False
        End Function

        Friend Function ReadName() As String
            Return sectionName
        End Function

        Public Partial Class IniKey
            ''' <summary>
            ''' A key's value stays Nothing until SetValue or AssignValue is called, for example
            ''' when Load reads a bare line with no value.
            ''' </summary>
            Private keyName As String
            Private keyValue As String
            Private parentSection As IniSection

            Friend Sub New(ByVal parent As IniSection, ByVal name As String)
                parentSection = parent
                keyName = name
            End Sub

            Public ReadOnly Property GetName As String
                Get
                    Return keyName
                End Get
            End Property

            Public ReadOnly Property GetValue As String
                Get
                    Return keyValue
                End Get
            End Property

            Friend Sub SetValue(ByVal value As String)
                keyValue = value
            End Sub

            Friend Sub AssignValue(ByVal value As String)
                keyValue = value
            End Sub

            Friend Function ReadValue() As String
                Return keyValue
            End Function

            ''' <summary>
            ''' Mirrors IniSection.ChangeName, but checks for a clash only within the parent
            ''' section, so keys in different sections may share a name.
            ''' </summary>
            Friend Function ChangeKeyName(ByVal newName As String) As Boolean
                newName = newName.Trim
                If newName.Length = 0 Then
                    Return False
                End If
                Dim existing As IniKey = parentSection.FindKey(newName)
                If existing IsNot Me AndAlso existing IsNot Nothing Then
                    Return False
                End If
                Try
                    ' Reaches straight into the parent's private keys table, which the nested
                    ' class can do, so that the table entry and keyName change together.
                    parentSection.keys.Remove(keyName)
                    parentSection.keys(newName) = Me
                    keyName = newName
                    Return True
                Catch ex As Exception
                    Trace.WriteLine(ex.Message)
                End Try
                Return False
            End Function

            Friend Function ReadKeyName() As String
                Return keyName
            End Function
        End Class

    End Class


    ''' <summary>
    ''' Reads a file in order, and each section line becomes the target for the entry lines that
    ''' follow it. With merge set, the existing sections are kept, and matching keys are overwritten
    ''' or extended. The reader is closed in Finally even if parsing throws.
    ''' </summary>
    Friend Sub Load(ByVal fileName As String, Optional ByVal merge As Boolean = False)
        Dim section As IniSection
        Dim reader As StreamReader
        Dim commentRegex As Regex
        Dim sectionRegex As Regex
        Dim entryRegex As Regex
        Dim line As String

        If Not merge Then
            ClearSections()
        End If
        section = Nothing
        reader = New StreamReader(fileName)
        Try
        ' The patterns come from the resource table. Group 1 of the section pattern is taken as
        ' the section name, and groups 1 and 2 of the entry pattern as the key name and value.
        commentRegex = New Regex(ResourceStrings.StringTable.GetString(18114), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        sectionRegex = New Regex(ResourceStrings.StringTable.GetString(18140), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        entryRegex = New Regex(ResourceStrings.StringTable.GetString(18232), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Do Until reader.EndOfStream
            line = reader.ReadLine()
            ' Empty lines are skipped before any pattern is tried. A line of spaces gets through,
            ' but as a bare key it trims to a blank name and adds nothing.
            If line = String.Empty Then Continue Do
            Dim match As Match = Nothing
            ' The comment pattern is tested first, so a line it matches is never treated as a
            ' section or entry.
            If commentRegex.Match(line).Success Then
                match = commentRegex.Match(line)
            ElseIf sectionRegex.Match(line).Success Then
                match = sectionRegex.Match(line)
                section = GetOrCreateSection(match.Groups(1).Value)
            ElseIf entryRegex.Match(line).Success AndAlso section IsNot Nothing Then
                match = entryRegex.Match(line)
                section.GetOrCreateKey(match.Groups(1).Value).SetValue(match.Groups(2).Value)
            Else
                ' An unmatched line inside a section becomes a key with no value. For example, a
                ' bare line "Flag" after a section line creates the key "Flag" with a Nothing
                ' value.
                If section IsNot Nothing Then
                    section.GetOrCreateKey(line)
                Else
                    Trace.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18282), line))
                End If
            End If
        Loop
        Finally
        reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the file, writing each section header followed by its keys. The order follows
    ''' Hashtable enumeration, which need not match the order the file was loaded in.
    ''' </summary>
    Friend Sub Save(ByVal fileName As String)
        Dim writer As StreamWriter = New StreamWriter(fileName, False)
        For Each section As IniSection In GetSections()
            Trace.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18354), section.GetName))
            writer.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18402), section.GetName))
            For Each key As IniSection.IniKey In section.GetKeys
                ' In VB, comparing Nothing with String.Empty using <> gives False. So the
                ' value-less keys created by Load take the name-only format, and the same bare
                ' line is written back out.
                If key.GetValue <> String.Empty Then
                    Trace.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18416), key.GetName, key.GetValue))
                    writer.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18460), key.GetName, key.GetValue))
                Else
                    Trace.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18478), key.GetName))
                    writer.WriteLine(String.Format(ResourceStrings.StringTable.GetString(18514), key.GetName))
                End If
            Next
        Next
        writer.Close()
    End Sub
    Friend ReadOnly Property GetSections As ICollection
        Get
            Return sections.Values
        End Get
    End Property

    ''' <summary>
    ''' Unlike GetOrCreateKey, this accepts a name that is blank after trimming and stores a section
    ''' under the empty name. It therefore never returns Nothing.
    ''' </summary>
    Friend Function GetOrCreateSection(ByVal sectionName As String) As IniSection
        Dim section As IniSection
        section = Nothing
        sectionName = sectionName.Trim
        If sections.ContainsKey(sectionName) Then
            section = sections(sectionName)
        Else
            section = New IniSection(Me, sectionName)
            sections(sectionName) = section
        End If
        Return section
    End Function

    Friend Function RemoveSection(ByVal sectionName As String) As Boolean
        sectionName = sectionName.Trim
        Return RemoveSectionItem(FindSection(sectionName))
    End Function
    Friend Function RemoveSectionItem(ByVal section As IniSection) As Boolean
        If section IsNot Nothing Then
            Try
                sections.Remove(section.GetName)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns whether the table is empty afterwards. Sections already handed out still exist but
    ''' are no longer reachable through this file.
    ''' </summary>
    Friend Function ClearSections() As Boolean
        sections.Clear()
        Return (sections.Count = 0)
    End Function

    Public Function FindSection(ByVal sectionName As String) As IniSection
        Dim section As IniSection
        sectionName = sectionName.Trim
        If sections.ContainsKey(sectionName) Then
            section = sections(sectionName)
        Else
            section = Nothing
        End If
        Return section
    End Function

    ''' <summary>
    ''' A missing section and a missing key both give String.Empty. A key that exists with no value
    ''' gives Nothing, so callers can tell those cases apart.
    ''' </summary>
    Friend Function GetValue(ByVal sectionName As String, ByVal keyName As String) As String
        Dim result As String
        Dim key As IniSection.IniKey
        Dim section As IniSection = FindSection(sectionName)
        If section IsNot Nothing Then
            key = section.FindKey(keyName)
            If key IsNot Nothing Then
                result = key.GetValue
            Else
                result = String.Empty
            End If
        Else
            result = String.Empty
        End If
        Return result
    End Function

    ''' <summary>
    ''' The section is created before the key name is checked. For example, SetValue("A", " ", "x")
    ''' leaves an empty section "A" in place and returns False.
    ''' </summary>
    Friend Function SetValue(ByVal sectionName As String, ByVal keyName As String, ByVal value As String) As Boolean
        Dim result As Boolean
        Dim section As IniSection = GetOrCreateSection(sectionName)
        If section IsNot Nothing Then
            Dim key As IniSection.IniKey = section.GetOrCreateKey(keyName)
            If key IsNot Nothing Then
                key.SetValue(value)
                result = True
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns False when the section is missing. Otherwise it returns whatever ChangeName decides
    ''' about a blank or clashing new name.
    ''' </summary>
    Friend Function RenameSection(ByVal sectionName As String, ByVal newName As String) As Boolean
        Dim result As Boolean
        Dim section As IniSection = FindSection(sectionName)
        If section IsNot Nothing Then
            result = section.ChangeName(newName)
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Looks up both the section and the key without creating either, then leaves the clash check
    ''' to ChangeKeyName within that section.
    ''' </summary>
    Friend Function RenameKey(ByVal sectionName As String, ByVal keyName As String, ByVal newName As String) As Boolean
        Dim result As Boolean
        Dim section As IniSection = FindSection(sectionName)
        If section IsNot Nothing Then
            Dim key As IniSection.IniKey = section.FindKey(keyName)
            If key IsNot Nothing Then
                result = key.ChangeKeyName(newName)
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns False when either the section or the key is missing. A section left empty by
    ''' removing its last key is kept.
    ''' </summary>
    Friend Function RemoveKey(ByVal sectionName As String, ByVal keyName As String) As Boolean
        Dim result As Boolean
        Dim section As IniSection = FindSection(sectionName)
        If section IsNot Nothing Then
            result = section.RemoveKey(keyName)
        Else
            result = False
        End If
        Return result

    End Function

End Class
End Namespace
