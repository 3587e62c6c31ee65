Option Compare Text
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.IO.Compression
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Model
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace ArchiveModel
    ''' <summary>A class representing a Simplebim archive.</summary>
    Public Class Archive
        Implements IDisposable
        ' Members
        Private _file As String
        Private _zipArchive As ZipArchive
        Private _isReadOnly As Boolean
        Private _signatureSettings As StandaloneSettings
        Private _signature As ArchiveSignature
        Private _password As String
        Private _open As Boolean

#Region "Constructors"
        ''' <summary>Creates a new <c>Archive</c>.</summary>
        ''' <param name="zipArchive">The archive.</param>
        Private Sub New(zipArchive As ZipArchive)
            _zipArchive = zipArchive
        End Sub
#End Region

#Region "Public Shared Methods"
        ''' <summary>Attempts to create a new archive.</summary>
        ''' <param name="signature">The signature.</param>
        ''' <param name="fileName">The file.</param>
        ''' <param name="password">The password.</param>
        ''' <param name="archive">If this method returns <c>True</c>, returns the created archive or <c>Null</c>.</param>
        ''' <returns>Returns <c>True</c> if the archive could be created.</returns>
        Public Shared Function TryCreate(signature As ArchiveSignature, fileName As String, password As String, ByRef archive As Archive) As Boolean
            ' Archive already exists but is overwritable?
            If File.Exists(fileName) Then
                Try
                    ' Delete existing file
                    File.Delete(fileName)
                Catch ex As Exception
                    Application.ReportError(String.Format(My.Resources.Archive_ResetExistingFile_DeleteFailed, fileName))
                    Return False
                End Try
            End If

            Dim fileStream As FileStream = New FileStream(fileName, FileMode.CreateNew)
            Dim zipArchive = New ZipArchive(fileStream, ZipArchiveMode.Update)

            Dim newArchive As Archive = New Archive(zipArchive)
            newArchive._file = fileName

            signature.SetIsPasswordEncrypted(Not String.IsNullOrWhiteSpace(password))
            signature.SetArchiveVersion(1)
            signature.SetArchiveTimestamp(DateTime.Now)
            newArchive._signature = signature

            ' Built in settings
            newArchive._signatureSettings = New StandaloneSettings(My.Resources.Archive_SignatureSettingsIdentifier)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_Signer, signature.Signer)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_Signature, signature.Signature)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_PasswordEncrypted, signature.IsPasswordEncrypted)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_Application, signature.Application)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_ApplicationVersion, signature.ApplicationVersion.RawVersion)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_ArchiveVersion, signature.ArchiveVersion)
            newArchive.Settings.SetOrAddValue(My.Resources.Archive_SettingKey_ArchiveTimestamp, signature.ArchiveTimestamp.ToString(My.Resources.Timestamp_Format))

            ' Write settings as archive signature
            newArchive.SetSignature()

            newArchive._open = True : newArchive._password = password : newArchive._isReadOnly = False : archive = newArchive

            ' Return success
            Return True
        End Function

        ''' <summary>Attempts to create a new archive.</summary>
        ''' <param name="file">The file.</param>
        ''' <param name="readOnly">Indicates if the archive shall be read only.</param>
        ''' <param name="password">The password.</param>
        ''' <param name="message">If this method returns <c>False</c> returns the error message.</param>
        ''' <param name="archive">If this method returns <c>True</c>, returns the created archive or <c>Null</c>.</param>
        ''' <returns>Returns <c>True</c> if the archive could be created.</returns>
        Public Shared Function TryCreate(file As String, [readOnly] As Boolean, password As String, ByRef message As String, ByRef archive As Archive) As Boolean
            Dim signer As String = vbNullString

            ' Check if file is provided
            If String.IsNullOrWhiteSpace(file) Then message = My.Resources.Archive_FileIsEmpty : Return False
            If Not System.IO.File.Exists(file) Then message = String.Format(My.Resources.Archive_FileDoesNotExit, file) : Return False

            Dim fileStream As FileStream = Nothing
            Try
                ' Open file in exclusive mode
                fileStream = New FileStream(file, FileMode.Open)

                ' Create archive using provided file
                Dim zipArchive As ZipArchive
                If [readOnly] Then
                    ' Create read only archive
                    zipArchive = New ZipArchive(fileStream, ZipArchiveMode.Read, False)
                Else
                    ' Create read/save archive
                    zipArchive = New ZipArchive(fileStream, ZipArchiveMode.Update, False)
                End If
                If True Then
                    ' Create Simplebim archive
                    Dim newArchive As Archive = New Archive(zipArchive)
                    newArchive._isReadOnly = [readOnly]
                    newArchive._password = password

                    ' Read archive signature
                    newArchive.ReadSignature()

                    ' Check if the archive is signed by the required signer
                    If TryGetArchiveRequiredSignature(signer) AndAlso Not String.Equals(newArchive.Signature.Signature, signer) Then
                        message = String.Format(My.Resources.Archive_FileSignedByInvalidSigner, file)
                        fileStream.Dispose()
                        Return False
                    End If

                    ' Check if the version of the archive is supported
                    If newArchive.Signature.ArchiveVersion > 1 AndAlso newArchive.Signature.BackwardCompatibleArchiveVersion > 1 Then
                        message = String.Format(My.Resources.Archive_ArchiveVersionNotSupported, file, newArchive.Signature.ArchiveVersion)
                        fileStream.Dispose()
                        Return False
                    End If

                    archive = newArchive

                End If
            Catch ex As Exception
                message = String.Format(My.Resources.Archive_FileIsNotAValidArchive, file, ex.Message)
                If fileStream IsNot Nothing Then fileStream.Dispose()
                Return False
            End Try

            ' Return success
            Return True
        End Function
#End Region

#Region "Public Methods"
        ''' <summary>Opens the archive.</summary>
        ''' <returns>Returns <c>True</c> if the archive has been opened.</returns>
        Public Function Open() As Boolean
            Dim signer As String = vbNullString

            If True Then
                ' Archive already open?
                If _open Then Return True
                If Not IsSigned Then
                    _open = True
                Else
                    ' Get required signer
                    If TryGetArchiveRequiredSignature(signer) Then
                        ' Archive signed by required signer?
                        If String.Equals(Signature.Signature, signer) Then _open = True
                    Else
                        ' No signer required
                        _open = True
                    End If
                End If
            End If

            Return _open
        End Function
#End Region

#Region "Public Properties"
        ''' <summary>Gets the archive file.</summary>
        ''' <value>The archive file.</value>
        Private ReadOnly Property ZipArchive As ZipArchive
            Get
                Return _zipArchive
            End Get
        End Property
        ''' <summary>Indicates if the archive is signed.</summary>
        ''' <value>Returns <c>True</c> if the archive is signed.</value>
        Public ReadOnly Property IsSigned As Boolean
            Get
                Return _signature IsNot Nothing
            End Get
        End Property
        ''' <summary>Indicates if the archive is read only.</summary>
        ''' <value>Returns <c>True</c> if the archive is read only.</value>
        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return _isReadOnly
            End Get
        End Property
        ''' <summary>Gets the archive signature.</summary>
        ''' <value>The archive signature.</value>
        Private ReadOnly Property Signature As ArchiveSignature
            Get
                Return _signature
            End Get
        End Property
        ''' <summary>Gets the signature settings.</summary>
        ''' <value>The signature settings.</value>
        Private ReadOnly Property Settings As StandaloneSettings
            Get
                Return _signatureSettings
            End Get
        End Property
        ''' <summary>Gets the names of all archive entries.</summary>
        ''' <value>The names of all archive entries.</value>
        Public ReadOnly Property EntryNames As ReadOnlyCollection(Of String)
            Get
                Dim names As New List(Of String)
                For Each entry In ZipArchive.Entries
                    names.Add(entry.Name)
                Next
                Return names.AsReadOnly
            End Get
        End Property
#End Region

#Region "Private Methods"
        ''' <summary>Sets the archive signature.</summary>
        Private Sub SetSignature()
            Dim entry As ZipArchiveEntry = Nothing
            Dim streamWriter As StreamWriter
            ' Open signature file and create one if necessary
            If True Then
                ' Archive signature file
                entry = ZipArchive.GetEntry(My.Resources.Archive_ArchiveSignatureFile)
                If entry IsNot Nothing Then entry.Delete()
                entry = ZipArchive.CreateEntry(My.Resources.Archive_ArchiveSignatureFile)
                streamWriter = New StreamWriter(entry.Open)

                ' Encrypt signature and write to stream
                Try
                    ' Write signature to stream
                    Dim encryptedSignature = New CrypticArchive().Encrypt(Settings.ToString)
                    streamWriter.Write(encryptedSignature)
                Finally
                    streamWriter.Dispose()
                End Try
            End If
        End Sub
        ''' <summary>Gets the archive signature.</summary>
        Private Sub ReadSignature()
            Dim signatureEntry As ArchiveEntry = Nothing
            Dim encryptedSignature As String
            Dim zipEntry As ZipArchiveEntry = Nothing
            Dim signatureStream As StreamReader

            ' Get signature
            If True Then
                ' Get archive entry
                If TryGetFirstValidEntry(My.Resources.Archive_ArchiveSignatureFile, signatureEntry) Then zipEntry = signatureEntry.ZipEntry Else Return
                ' Read encrypted signature
                signatureStream = New StreamReader(zipEntry.Open)
                encryptedSignature = signatureStream.ReadToEnd
                signatureStream.Close()
            End If

            ' Decrypt signature 
            Dim decryptedSignature = New CrypticArchive().Decrypt(encryptedSignature)

            Dim stream As MemoryStream = New MemoryStream()
            Dim stringWriter As New StreamWriter(stream)
            stringWriter.Write(decryptedSignature)
            stringWriter.Flush()
            stream.Position = 0
            ' Copy settings from signature
            Dim signatureSettings As StandaloneSettings = New StandaloneSettings(stream)
            stringWriter.Dispose()
            stream = Nothing

            ' Store settings
            _signatureSettings = signatureSettings

            ' Get archive settings
            Dim signer = signatureSettings.GetStringValue(My.Resources.Archive_SettingKey_Signer, String.Empty).Value
            Dim archiveSignature = signatureSettings.GetStringValue(My.Resources.Archive_SettingKey_Signature, String.Empty).Value
            Dim isPasswordEncrypted = signatureSettings.GetBooleanValue(My.Resources.Archive_SettingKey_PasswordEncrypted, False).Value
            Dim signatureApplication = signatureSettings.GetStringValue(My.Resources.Archive_SettingKey_Application, String.Empty).Value
            Dim signatureApplicationVersion As Developer.Core.Version = New Developer.Core.Version(signatureSettings.GetStringValue(My.Resources.Archive_SettingKey_ApplicationVersion, String.Empty).Value)
            Dim archiveVersion As Integer = signatureSettings.GetIntegerValue(My.Resources.Archive_SettingKey_ArchiveVersion, 1).Value
            Dim backwardCompatibleArchiveVersion As Integer = signatureSettings.GetIntegerValue(My.Resources.Archive_SettingKey_BackwardCompatibleArchiveVersion, 1).Value
            Dim timestampValue = signatureSettings.GetStringValue(My.Resources.Archive_SettingKey_ArchiveTimestamp, String.Empty).Value
            Dim timestamp As DateTime
            DateTime.TryParseExact(timestampValue, My.Resources.Timestamp_Format, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, timestamp)
            _signature = New ArchiveSignature(signer, archiveSignature, signatureApplication, signatureApplicationVersion)
            _signature.SetBackwardCompatibleArchiveVersion(backwardCompatibleArchiveVersion)
            _signature.SetIsPasswordEncrypted(isPasswordEncrypted)
            _signature.SetArchiveVersion(archiveVersion)
            _signature.SetArchiveTimestamp(timestamp)
        End Sub
        ''' <summary>Archives the data of the given file.</summary>
        ''' <param name="name">The name of the archive entry.</param>
        ''' <param name="file">The file to add.</param>
        Public Sub AddArchiveEntry(name As String, file As String)
            Dim memoryStream As MemoryStream
            ' Get memory stream from physical file
            If True Then
                Using fileStream As New FileStream(file, FileMode.Open, FileAccess.Read)
                    Dim fileData As Byte() = New Byte(CInt(fileStream.Length - 1)) {}
                    Dim numBytesToRead As Integer = CInt(fileStream.Length)
                    Dim numBytesRead As Integer = 0

                    While numBytesToRead > 0
                        Dim n As Integer = fileStream.Read(fileData, numBytesRead, numBytesToRead)
                        If n = 0 Then Exit While

                        numBytesRead += n
                        numBytesToRead -= n
                    End While

                    numBytesToRead = fileData.Length
                    memoryStream = New MemoryStream()

                    memoryStream.Write(fileData, 0, numBytesToRead)
                End Using
            End If

            AddArchiveEntry(name, memoryStream)

            ' Clean up
            memoryStream.Dispose()
        End Sub
        ''' <summary>Archives the data of the given stream.</summary>
        ''' <param name="name">The name of the archive entry.</param>
        ''' <param name="stream">The stream to add.</param>
        Public Sub AddArchiveEntry(name As String, stream As MemoryStream)
            Dim entryStream As Stream
            ' Create archive entry 
            If True Then
                entryStream = ZipArchive.CreateEntry(name).Open
            End If
            Dim encStream As Stream
            If Not IsSigned Then
                ' Write plain stream to archive directly if archive is not signed
                stream.CopyTo(entryStream)
            Else
                ' Encrypt with the provided password
                If Not String.IsNullOrWhiteSpace(_password) Then
                    ' Encrypt plain stream using provided password
                    encStream = New CrypticCustom(_password).Encrypt(stream)
                Else
                    ' Encrypt plain stream using archive default password
                    encStream = New CrypticArchive().Encrypt(stream)
                End If
                ' Write the encrypted stream
                encStream.CopyTo(entryStream)
                encStream.Dispose()
            End If
            ' Set/update settings
            Dim entrySettings = Settings.GetOrAddNode(name)
            entrySettings.Values.Clear()
            Dim md5 = Tools.GetMD5(entryStream)
            entrySettings.SetOrAddValue(My.Resources.Archive_Settings_MD5, md5)
            ' Close stream
            entryStream.Dispose()
        End Sub
        ''' <summary>Tries to get the name of the first entry matching the given pattern.</summary>
        ''' <param name="pattern">The pattern to search, multiple patterns shall be separated by |.</param>
        ''' <param name="name">If this method returns <c>True</c>, returns the name of the first matching entry.</param>
        ''' <returns>Returns <c>True</c> if an archive entry matching the given pattern could be found.</returns>
        Public Function TryGetFirstEntryName(pattern As String, ByRef name As String) As Boolean
            ' Check patterns
            If String.IsNullOrWhiteSpace(pattern) Then Return False
            ' Check all entries
            Dim patterns As String() = pattern.Split("|"c)

            For Each archiveEntry As ZipArchiveEntry In ZipArchive.Entries
                For Each entryPattern As String In patterns
                    ' Matching entry found?
                    If archiveEntry.Name Like entryPattern Then name = archiveEntry.Name : Return True
                Next
            Next

            ' No entry found
            Return False
        End Function
        ''' <summary>Tries to get the first archive entry that conforms to the given pattern and provides settings.</summary>
        ''' <param name="pattern">The pattern to search, multiple patterns shall be separated by |.</param>
        ''' <param name="entry">If this method returns <c>True</c> the first valid <c>ArchiveEntry</c>.</param>
        ''' <returns>Returns <c>True</c> if a valid <c>ArchiveEntry</c> could be found.</returns>
        Public Function TryGetFirstValidEntry(pattern As String, ByRef entry As ArchiveEntry) As Boolean
            Dim entryName As String = Nothing
            Dim zipEntry As ZipArchiveEntry = Nothing
            Dim message As String = Nothing

            If Not TryGetFirstEntryName(pattern, entryName) Then Return False
            zipEntry = ZipArchive.GetEntry(entryName)

            ' The signature file needs no validation
            Dim archiveEntry As ArchiveEntry = New ArchiveEntry(zipEntry)
            If String.Equals(zipEntry.Name, My.Resources.Archive_ArchiveSignatureFile) Then
                entry = archiveEntry
                Return True
            End If

            If Not ValidateEntry(archiveEntry, message) Then
                Return False
            Else
                entry = archiveEntry
                Return True
            End If
        End Function
        ''' <summary>Tries to get an memory stream of the data of the given archive entry.</summary>
        ''' <param name="entry">The <c>ArchiveEntry</c>.</param>
        ''' <param name="message">If this method returns <c>False</c> the reason.</param>
        ''' <param name="stream">If this method returns <c>True</c> the stream.</param>
        ''' <returns>Returns <c>True</c> if the stream can be created.</returns>
        Public Function TryGetMemoryStream(entry As ArchiveEntry, ByRef message As String, ByRef stream As MemoryStream) As Boolean
            ' Get original memory stream
            Dim originalMemoryStream = GetOriginalMemoryStream(entry)

            Dim memoryStream = DecryptMemoryStream(originalMemoryStream, message)

            If memoryStream IsNot Nothing Then stream = memoryStream : Return True Else Return False
        End Function
        ''' <summary>Validates the given archive entry.</summary>
        ''' <param name="entry">The entry to validate.</param>
        ''' <returns>Returns <c>True</c> if the entry is valid.</returns>
        Public Function ValidateEntry(entry As ArchiveEntry, ByRef message As String) As Boolean
            ' Get settings of archive entry
            Dim entryMD5 As String
            Dim entrySettings As SettingsNode = Nothing
            If True Then
                ' Get MD5 of entry from settings
                If Not Settings.TryGetNode(entry.Name, entrySettings) Then message = String.Format(My.Resources.Archive_EntrySettingsNotFound, entry.Name) : Return False
                entryMD5 = entrySettings.GetStringValue(My.Resources.Archive_Settings_MD5, String.Empty).Value
            End If
            ' Validate entry using MD5 hash of original entry
            If True Then
                ' Check for stored hash
                If String.IsNullOrEmpty(entryMD5) Then message = String.Format(My.Resources.Archive_EntryHasNoMd5Hash, entry.Name) : Return False
                ' Get original (archived) MD5
                Dim originalMD5 = Tools.GetMD5(GetOriginalMemoryStream(entry))
                ' Compare original with stored MD5 of the entry
                If String.Equals(originalMD5, entryMD5) Then Return True Else message = String.Format(My.Resources.Archive_EntryIsInvalid, entry.Name) : Return False
            End If
        End Function
#End Region

#Region "Private Methods"

        ''' <summary>Gets the original memory stream of the given <c>ArchiveEntry</c>.</summary>
        ''' <param name="entry">The <c>ArchiveEntry</c>.</param>
        ''' <returns>Returns the memory stream.</returns>
        Private Function GetOriginalMemoryStream(entry As ArchiveEntry) As MemoryStream
            Dim originalStream As Stream = entry.ZipEntry.Open
            Dim originalMemoryStream As New MemoryStream
            Dim buffer(4096) As Byte

            Dim count As Integer = originalStream.Read(buffer, 0, buffer.Length)
            While count > 0
                originalMemoryStream.Write(buffer, 0, count)
                count = originalStream.Read(buffer, 0, buffer.Length)
            End While
            originalStream.Dispose()
            Return originalMemoryStream
        End Function

        ''' <summary>Decrypts an archive entry using the given memory stream.</summary>
        ''' <param name="inStream">The original memory stream.</param>
        ''' <param name="message">If decryption fails the reason.</param>
        ''' <returns>Returns the decrypted memory stream.</returns>
        Private Function DecryptMemoryStream(inStream As MemoryStream, ByRef message As String) As MemoryStream
            ' Get entry Stream
            Dim stream As MemoryStream
            If Not IsSigned Then
                ' Unsigned archive, entry is not encrypted
                stream = inStream
            ElseIf Not Signature.IsPasswordEncrypted Then
                ' Decrypt using archive default password
                Dim c As CrypticArchive = New CrypticArchive
                Try
                    stream = c.Decrypt(inStream)
                Catch ex As Exception
                    message = String.Format(My.Resources.Archive_FileCouldNotBeDecrypted, ex.Message)
                    stream = Nothing
                End Try
            ElseIf Not String.IsNullOrWhiteSpace(_password) Then
                ' Decrypt using the provided password
                Try
                    stream = New CrypticCustom(_password).Decrypt(inStream)
                Catch ex As Exception
                    message = My.Resources.Archive_FileCouldNotBeDecrypted_PasswordProtected
                    stream = Nothing
                End Try
            Else
                ' Password protected but no password provided
                message = My.Resources.Archive_FileCouldNotBeDecrypted_PasswordRequired
                stream = Nothing
            End If
            Return stream
        End Function

        ''' <summary>Tries to get the required signer of the archive.</summary>
        ''' <param name="signer">The required signer.</param>
        ''' <returns><c>True</c> if the archive requires a signer.</returns>
        Public Shared Function TryGetArchiveSigner(ByRef signer As String) As Boolean
            Return TryGetArchiveStringValue(My.Resources.Archive_SettingKey_Signer, signer)
        End Function

        ''' <summary>Tries to get the signature of the archive.</summary>
        ''' <param name="signature">The signature.</param>
        ''' <returns><c>True</c> if the archive requires a signer.</returns>
        Public Shared Function TryGetArchiveSignature(ByRef signature As String) As Boolean
            Return TryGetArchiveStringValue(My.Resources.Archive_SettingKey_Signature, signature)
        End Function

        ''' <summary>Tries to get the required signer of the archive.</summary>
        ''' <param name="signature">The required signer.</param>
        ''' <returns><c>True</c> if the archive requires a signer.</returns>
        Public Shared Function TryGetArchiveRequiredSignature(ByRef signature As String) As Boolean
            Return TryGetArchiveStringValue(My.Resources.Archive_Setting_RequiredSignature, signature)
        End Function

        ''' <summary>Tries to get the archive password.</summary>
        ''' <param name="password">The archive password.</param>
        ''' <returns><c>True</c> if the archive requires a password.</returns>
        Public Shared Function TryGetArchivePassword(ByRef password As String) As Boolean
            Return TryGetArchiveStringValue(My.Resources.Archive_Settings_Password, password)
        End Function

        ''' <summary>Tries to get an archive setting value.</summary>
        ''' <param name="key">The key of the setting to get.</param>
        ''' <param name="value">The setting value.</param>
        ''' <returns><c>True</c> if the archive contains the setting.</returns>
        Private Shared Function TryGetArchiveStringValue(key As String, ByRef value As String) As Boolean
            Dim signatureNode As SettingsNode = Nothing
            Dim result As SettingsStringValue = Nothing
            ' Get archive base signature
            If Not TryGetArchiveSignatureNode(signatureNode) Then Return False

            ' Get value and return
            If Not signatureNode.TryGetStringValue(key, result) Then Return False
            If String.IsNullOrWhiteSpace(result.Value) Then Return False Else value = result.Value : Return True
        End Function

        ''' <summary>Tries to get the archive signature node of the Simplebim config.</summary>
        ''' <param name="node">The node or <c>Nothing</c> if no signature node has been configured.</param>
        ''' <returns><c>True</c> if a signature node is configured.</returns>
        Private Shared Function TryGetArchiveSignatureNode(ByRef node As SettingsNode) As Boolean
            ' Get signature node from config file
            Dim signatureNode As SettingsNode = Nothing
            If True Then
                If Not Application.Settings.TryGetNode(My.Resources.Archive_Settings_RequiredSignature, signatureNode) Then
                    Application.Settings.TryGetNode(My.Resources.Archive_SignatureSettingsIdentifier, signatureNode)
                End If
                If signatureNode Is Nothing Then Return False
            End If
            ' Return result
            node = signatureNode : Return True
        End Function
#End Region

#Region "IDisposable Support"

        ''' <summary>To detect redundant calls.</summary>
        Private disposedValue As Boolean

        ''' <summary>Disposes all open ressources.</summary>
        ''' <param name="disposing">Indicates if the method the call is automatic or manual.</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing AndAlso _zipArchive IsNot Nothing Then
                    ' Update signature of writable archive
                    If Not _isReadOnly Then
                        SetSignature()
                    End If
                    ' Close archive
                    _zipArchive.Dispose() : _zipArchive = Nothing
                End If
            End If

            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
#End Region

    End Class
End Namespace
