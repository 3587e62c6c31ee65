' Saves a tree of settings nodes to XML files and loads it back, storing any child node that has a
' string Location in its own linked file. Writing walks the tree recursively and first builds a
' map from file path to XmlFile, then serializes each entry with XmlSerializer. Reading
' deserializes one file, converts its values into the target node, and either fills child nodes
' inline or follows their links into further files relative to the current folder. Standalone
' settings keep their key and path as temporary values around the write and have them stripped
' after the read; the string and stream forms inline everything and never follow links.
Imports System.IO
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.Settings.Serialization.Xml

Namespace Settings.Xml

    Public Class XmlFileSerializer

#Region "Methods"

        Private Sub New()
            'Nem lehet példányosítani, csak statikusan lehet használni
        End Sub

#Region "Static"

#Region "Write"

        ''' <summary>
        ''' Writes the global Application.Settings tree, with its root file at folder path and its
        ''' name built from file and extension.
        ''' </summary>
        Public Shared Sub Write(ByVal path As String, ByVal file As String, ByVal [extension] As String)

            WriteFiles([Application].Settings, path, file, [extension])

        End Sub

        ''' <summary>
        ''' The key, and the path only when HasPath is true, are stored as ordinary values so that
        ''' ReadStandalone can restore them from the file.
        ''' </summary>
        Public Shared Sub Write(ByVal node As StandaloneSettings, ByVal path As String, ByVal file As String, ByVal [extension] As String)

            'Standalone key beírása
            node.SetOrAddValue(My.Resources.StandaloneSettingsKey, node.Key)

            If node.HasPath Then
                node.SetOrAddValue(My.Resources.StandaloneSettingsPath, node.Path)
            End If

            WriteFiles(node, path, file, [extension])

            ' Both values are removed again after the write, so the in-memory node ends up with
            ' the values it had before the call.
            node.RemoveValue(My.Resources.StandaloneSettingsKey)
            node.RemoveValue(My.Resources.StandaloneSettingsPath)

        End Sub

        Private Shared Sub WriteFiles(ByVal node As SettingsNode, ByVal folder As String, ByVal fileName As String, ByVal [extension] As String)

            ' Paths are compared case-insensitively, so one file reached through paths that differ
            ' only in case is written once.
            Dim xmlFiles As New Dictionary(Of String, XmlFile)(StringComparer.OrdinalIgnoreCase)
            Dim textWriter As StreamWriter = Nothing

            ' The whole tree is converted before anything is written, so the loop below sees every
            ' file the tree needs.
            ParseNodeObject(node, folder, fileName, [extension], xmlFiles)

            For Each entry As KeyValuePair(Of String, XmlFile) In xmlFiles
                Try
                    Dim serializer As New XmlSerializer(GetType(XmlFile))
                    ' StreamWriter(path) overwrites an existing file with the same name.
                    textWriter = New StreamWriter(entry.Key)
                    serializer.Serialize(textWriter, entry.Value)
                    textWriter.Close()
                Catch ex As Exception
                    ' A failing file is reported and the loop goes on with the remaining entries.
                    [Application].ReportError(String.Format(My.Resources.UnableToWrite, entry.Key), ex)
                Finally
                    ' Closing again in Finally releases the handle when Serialize throws; after a
                    ' normal Close this second call has no effect.
                    If textWriter IsNot Nothing Then textWriter.Close()
                    textWriter = Nothing
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Converts node into a new XmlFile registered under its formatted path, unless an entry
        ''' for that path already exists. Children with a non-blank string Location become link
        ''' entries backed by their own files, and all other children are inlined.
        ''' </summary>
        Friend Shared Sub ParseNodeObject(ByVal node As SettingsNode, ByVal folder As String, ByVal fileName As String, ByVal [extension] As String, ByVal files As Dictionary(Of String, XmlFile))
            Dim settingsFile As XmlFile
            Dim linkNode As XmlNode
            Dim settingsValue As XmlValueBase = Nothing
            Dim relativePath As String = String.Empty
            Dim relativeFilePath As String = String.Empty

            ' CreateDirectory creates any missing parent folders and does nothing when the folder
            ' already exists.
            IO.Directory.CreateDirectory(folder)
            settingsFile = New XmlFile
            Dim relativePathToFile As String = String.Format(My.Resources.SettingsFilePath, folder, fileName, [extension])
            If Not files.ContainsKey(relativePathToFile) Then
                files.Add(relativePathToFile, settingsFile)
            End If

            'Értékek hozzáadása
            For Each value As SettingsValueBase In node.Values
                ' Values that Helper cannot convert are left out of the file without any error.
                If Helper.TryConvertSimpleValueToXmlValue(value, settingsValue) Then
                    settingsFile.Values.Add(settingsValue)
                End If
            Next

            'Csomópontok hozzáadása
            For Each childNode As SettingsNode In node.Nodes
                If childNode.Location IsNot Nothing AndAlso
                   TypeOf (childNode.Location) Is String AndAlso
                   Not String.IsNullOrWhiteSpace(CType(childNode.Location, String)) Then

                    ' The link entry carries only the key and the location string; the child's
                    ' values and nodes go into the file produced by the recursive call below.
                    linkNode = New XmlNode(CType(childNode.Location, String))
                    linkNode.Key = childNode.Key
                    settingsFile.Nodes.Add(linkNode)
                    ' The location is resolved against the current folder, so a nested link file
                    ' lands relative to its parent file's folder.
                    RelativePathFromRootByAbsolutePath(CType(childNode.Location, String), folder, relativePath, relativeFilePath)
                    ParseNodeObject(childNode, relativePath, relativeFilePath, [extension], files)
                Else
                    settingsFile.Nodes.Add(ParseNodeObject(childNode, folder, [extension], files))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Inline form: returns the node as an XmlNode to embed in its parent, while link children
        ''' inside it still register separate files in files.
        ''' </summary>
        Friend Shared Function ParseNodeObject(ByVal node As SettingsNode, ByVal folder As String, ByVal [extension] As String, ByVal files As Dictionary(Of String, XmlFile)) As XmlNode
            Dim linkNode As XmlNode
            Dim settingsValue As XmlValueBase = Nothing

            Dim relativePath As String = String.Empty
            Dim relativeFilePath As String = String.Empty

            Dim xmlParentNode As New XmlNode
            xmlParentNode.Key = node.Key

            'Értékek hozzáadása
            For Each value As SettingsValueBase In node.Values
                If Helper.TryConvertSimpleValueToXmlValue(value, settingsValue) Then
                    xmlParentNode.Values.Add(settingsValue)
                End If
            Next

            'Csomópontok feltöltése
            For Each childNode As SettingsNode In node.Nodes
                ' Inside an inlined node, any string Location counts as a link, even a blank one.
                ' It is split into subfolder and file name relative to the same folder.
                If childNode.Location IsNot Nothing AndAlso TypeOf (childNode.Location) Is String Then
                    linkNode = New XmlNode(CType(childNode.Location, String))
                    linkNode.Key = childNode.Key
                    xmlParentNode.Nodes.Add(linkNode)
                    RelativePathFromRootByAbsolutePath(CType(childNode.Location, String), folder, relativePath, relativeFilePath)
                    ParseNodeObject(childNode, relativePath, relativeFilePath, [extension], files)
                Else
                    xmlParentNode.Nodes.Add(ParseNodeObject(childNode, folder, [extension], files))
                End If
            Next

            Return xmlParentNode
        End Function

        ''' <summary>
        ''' Splits location at its last separator into a folder below root and a bare file name.
        ''' Example: location "a" &amp; sep &amp; "b" &amp; sep &amp; "c" with root R gives
        ''' relativePath R &amp; sep &amp; "a" &amp; sep &amp; "b" and relativeFilePath "c"; without
        ''' any separator the result is R and the whole location.
        ''' </summary>
        Private Shared Sub RelativePathFromRootByAbsolutePath(ByVal location As String, ByVal root As String, ByRef relativePath As String, ByRef relativeFilePath As String)
            If location.Contains(My.Resources.CharFileSeparator) Then
                relativePath = location.Substring(0, location.LastIndexOf(My.Resources.CharFileSeparator, StringComparison.Ordinal))
                ' A location that already starts with the separator keeps exactly one separator
                ' between root and the subfolder. A location that is only a separator plus a name
                ' gives root & sep as the folder.
                If Not relativePath.StartsWith(My.Resources.CharFileSeparator) Then
                    relativePath = My.Resources.CharFileSeparator & relativePath
                End If
                relativePath = root & relativePath
                relativeFilePath = location.Substring(location.LastIndexOf(My.Resources.CharFileSeparator, StringComparison.Ordinal) + 1)
            Else
                relativePath = root
                relativeFilePath = location
            End If
        End Sub

        ''' <summary>
        ''' Builds a single XmlFile string for node; Location is ignored, so every descendant is
        ''' inlined through ToXmlNode.
        ''' </summary>
        Friend Shared Function ToXmlString(ByVal node As SettingsNode) As String
            Dim writer As StringWriter = Nothing
            Dim settingsFile As XmlFile = Nothing
            Dim settingsValue As XmlValueBase = Nothing

            settingsFile = New XmlFile

            'Értékek hozzáadása
            For Each value As SettingsValueBase In node.Values
                If Helper.TryConvertSimpleValueToXmlValue(value, settingsValue) Then
                    settingsFile.Values.Add(settingsValue)
                End If
            Next

            'Csomópontok hozzáadása
            For Each childNode As SettingsNode In node.Nodes
                settingsFile.Nodes.Add(ToXmlNode(childNode))
            Next

            Dim serializer As New XmlSerializer(GetType(XmlFile))
            writer = New StringWriter
            serializer.Serialize(writer, settingsFile)
            ' The text is read from the StringWriter before Close is called on it.
            Dim result As String = writer.ToString()
            writer.Close()
            Return result
        End Function

        ''' <summary>
        ''' Recursive copy of a node's key, convertible values and all descendants, with no link
        ''' handling.
        ''' </summary>
        Friend Shared Function ToXmlNode(ByVal node As SettingsNode) As XmlNode
            Dim result As XmlNode = Nothing
            Dim settingsValue As XmlValueBase = Nothing

            result = New XmlNode
            result.Key = node.Key

            'Értékek hozzáadása
            For Each value As SettingsValueBase In node.Values
                If Helper.TryConvertSimpleValueToXmlValue(value, settingsValue) Then
                    result.Values.Add(settingsValue)
                End If
            Next

            'Csomópontok rekurzív beszúrása
            For Each childNode As SettingsNode In node.Nodes
                result.Nodes.Add(ToXmlNode(childNode))
            Next

            Return result
        End Function

#End Region

#Region "Read"

        ''' <summary>
        ''' The full path is split into folder, base name and extension; Substring(1) drops the
        ''' leading dot. For a file without an extension, GetExtension returns an empty string, so
        ''' Substring throws, and the error is reported.
        ''' </summary>
        Public Shared Sub Read(ByVal file As String)
            Try
                Read(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file), Path.GetExtension(file).Substring(1))
            Catch ex As Exception
                [Application].ReportError(My.Resources.UnableToRead & file, ex)
            End Try
        End Sub

        Public Shared Sub Read(ByVal path As String, ByVal file As String, [extension] As String)
            ' The global tree is passed to Clear with the application settings key before Read
            ' fills it through GetOrAdd.
            [Application].Settings.Clear(My.Resources.ApplicationSettingsKey)
            Read([Application].Settings, path, file, [extension])
        End Sub

        Public Shared Function ReadStandalone(ByVal file As String) As StandaloneSettings
            Try
                Return ReadStandalone(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file), Path.GetExtension(file).Substring(1))
            Catch ex As Exception
                [Application].ReportError(My.Resources.UnableToRead & file, ex)
                ' Callers get Nothing when the path cannot be split, so they must check the
                ' result.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The inner Read ignores errors and missing files, so a missing file yields an empty node
        ''' with the top-level key and an empty path.
        ''' </summary>
        Public Shared Function ReadStandalone(ByVal path As String, ByVal file As String, [extension] As String) As StandaloneSettings
            Dim node As New StandaloneSettings(My.Resources.TopLevelSettingsKey)
            Read(node, path, file, [extension])
            ' Falls back to TopLevelSettingsKey when the file holds no stored key.
            node.Key = node.GetStringValue(My.Resources.StandaloneSettingsKey, My.Resources.TopLevelSettingsKey).Value
            node.SetPath(node.GetStringValue(My.Resources.StandaloneSettingsPath, String.Empty).Value)
            ' The helper values are removed so that they do not show up among the node's own
            ' settings.
            node.RemoveValue(My.Resources.StandaloneSettingsKey)
            node.RemoveValue(My.Resources.StandaloneSettingsPath)
            Return node
        End Function

        ''' <summary>
        ''' Loads one file into node. fileName may contain subfolders, which are moved onto folder
        ''' first. If the file is missing, nothing happens.
        ''' </summary>
        Friend Shared Sub Read(ByVal node As SettingsNode, ByVal folder As String, ByVal fileName As String, ByVal [extension] As String)
            Dim reader As StreamReader = Nothing
            Dim childNode As SettingsNode = Nothing
            Dim relativePath As String = String.Empty 'Az adott műveletig elkészül a relatív könyvtárstruktúra
            Dim relativeFilePath As String = String.Empty 'Az adott műveletig elkészül a relatív elérési út

            Try
                RelativePathFromRootByAbsolutePath(fileName, folder, relativePath, relativeFilePath)
                Dim filePath As String = String.Format(My.Resources.SettingsFilePath, relativePath, relativeFilePath, [extension])
                ' A missing file is skipped, which is how an absent link target is handled.
                If File.Exists(filePath) Then
                    Dim serializer As New XmlSerializer(GetType(XmlFile))
                    Dim settingsFile As XmlFile

                    reader = New StreamReader(filePath)
                    settingsFile = CType(serializer.Deserialize(reader), XmlFile)
                    reader.Close()

                    'Értékek hozzáadása
                    For Each value As XmlValueBase In settingsFile.Values
                        Helper.ConvertXmlValueToSimpleValue(value, node)
                    Next

                    'Csomópontok hozzáadása
                    For Each childXmlNode As XmlNode In settingsFile.Nodes
                        ' GetOrAdd reuses existing children, so reading into a node that already
                        ' has content merges into it.
                        childNode = node.Nodes.GetOrAdd(childXmlNode.Key)
                        If String.IsNullOrWhiteSpace(childXmlNode.Link) Then
                            ' Inline children are read with the folder of this file, so links
                            ' nested inside them resolve from the same place.
                            Read(childNode, childXmlNode, relativePath, [extension])
                        Else
                            ' Setting Location makes a later Write store this child in its own
                            ' file again, because Write treats a non-blank string Location as a
                            ' link.
                            childNode.Location = childXmlNode.Link
                            Read(childNode, relativePath, childXmlNode.Link, [extension])
                        End If
                    Next
                End If
            Catch ex As Exception
                'Ha valami probléma van az olvasással, akkor nem csinálunk semmit!!!.
            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Fills node from an XmlNode already parsed from its parent file, recursing into inline
        ''' children.
        ''' </summary>
        Friend Shared Sub Read(ByVal node As SettingsNode, ByVal source As XmlNode, ByVal folder As String, ByVal [extension] As String)
            Dim childNode As SettingsNode = Nothing

            'Értékek hozzáadása
            For Each value As XmlValueBase In source.Values
                Helper.ConvertXmlValueToSimpleValue(value, node)
            Next

            'Csomópontok rekurzív beszúrása
            For Each childXmlNode As XmlNode In source.Nodes
                childNode = node.Nodes.GetOrAdd(childXmlNode.Key)
                ' A null or empty extension makes every child read inline, even one with a link;
                ' ReadStream depends on this to avoid touching the file system. This path does not
                ' set Location on linked children.
                If String.IsNullOrEmpty([extension]) OrElse String.IsNullOrWhiteSpace(childXmlNode.Link) Then
                    Read(childNode, childXmlNode, folder, [extension])
                Else
                    Read(childNode, folder, childXmlNode.Link, [extension])
                End If
            Next
        End Sub

        ''' <summary>
        ''' Unlike Read, this has no error handling, so deserialization failures reach the caller.
        ''' Closing the StreamReader also closes the source stream.
        ''' </summary>
        Friend Shared Sub ReadStream(ByVal node As SettingsNode, ByVal source As Stream)
            Dim reader As StreamReader = Nothing
            Dim settingsFile As XmlFile = Nothing
            Dim folder As String = Nothing
            Dim fileExtension As String = Nothing

            Dim serializer As New XmlSerializer(GetType(XmlFile))
            reader = New StreamReader(source)
            settingsFile = CType(serializer.Deserialize(reader), XmlFile)
            reader.Close()

            'Értékek hozzáadása
            For Each value As XmlValueBase In settingsFile.Values
                Helper.ConvertXmlValueToSimpleValue(value, node)
            Next

            'Csomópontok rekurzív beszúrása
            For Each childXmlNode As XmlNode In settingsFile.Nodes
                ' folder and fileExtension stay Nothing, so the inline Read overload never follows
                ' links from a stream.
                Read(node.Nodes.GetOrAdd(childXmlNode.Key), childXmlNode, folder, fileExtension)
            Next
        End Sub

#End Region

#End Region '//Static

#End Region '//Methods

    End Class
End Namespace
