Imports System.IO
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IDisposable

#Region "Public Events"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns copy of cube stream.
    ''' </summary>
    ''' 
    ''' <returns>The <see cref="FileStream"/>.</returns>
    Public Function GetStream() As FileStream
        ' An empty name makes the method write to a temp file, and Nothing for models is passed on
        ' to every section writer.
        Return GetStream(String.Empty, Nothing)
    End Function

    ''' <summary>
    ''' Returns copy of cube stream.
    ''' </summary>
    ''' 
    ''' <param name="fileName">
    ''' The new path.
    ''' </param>
    ''' 
    ''' <returns>The <see cref="FileStream"/>.</returns>
    Public Function GetStream(fileName As String) As FileStream
        Return GetStream(fileName, Nothing)
    End Function

    ''' <summary>
    ''' Returns copy of cube stream.
    ''' </summary>
    ''' 
    ''' <param name="models">
    ''' The collection that contains models to be returned.
    ''' </param>
    ''' 
    ''' <returns>The <see cref="FileStream"/>.</returns>
    Public Function GetStream(models As ModelCollection) As FileStream
        Return GetStream(String.Empty, models)
    End Function

    ''' <summary>
    ''' Returns copy of cube stream.
    ''' </summary>
    ''' 
    ''' <param name="fileName">
    ''' The new path.
    ''' </param>
    ''' 
    ''' <param name="models">
    ''' The collection that contains models to be returned.
    ''' </param>
    ''' 
    ''' <returns>The <see cref="FileStream"/>.</returns>
    Public Function GetStream(fileName As String, models As ModelCollection) As FileStream
        Dim stream As FileStream
        Dim writer As BinaryWriter
        Dim mainSection As StreamSectionWriter
        Dim metadataSection As StreamSectionWriter
        Dim name As String

        ' A disposed cube fails here, before any file is created.
        ThrowIfDisposed()

        ' Keys of the coupled strings (identity metadata, URIs, GUIDs) come from the cube's string table.
        InitStrings()

        ' The temp folder must exist before a temp file name is used below. CreateDirectory does
        ' nothing if the folder is already there.
        Directory.CreateDirectory(Path.GetFullPath(GetTempFolder(True)))

        If Not String.IsNullOrEmpty(fileName) Then
            name = fileName
        Else
            name = GetTempFile(Nothing)
        End If

        ' FileMode.CreateNew throws if the file already exists, so a caller-supplied name must
        ' point to a file that does not exist yet. ReadWrite lets the caller read back the
        ' returned stream.
        stream = New FileStream(name, FileMode.CreateNew, FileAccess.ReadWrite)

        Try

        writer = New BinaryWriter(stream)

        ' header
        mainSection = New StreamSectionWriter(1, Me, writer)

        mainSection.WriteString(CUBE_VERSION)

        ' metadata
        metadataSection = New StreamSectionWriter(2, mainSection)

        Metadata.SetItem("", "")

        ' The user name and this assembly's identity and runtime version are stored again on every
        ' save.
        Metadata.SetItem("", Environment.UserName)

        Metadata.SetItem("", Assembly.GetExecutingAssembly().FullName)

        Metadata.SetItem("", Assembly.GetExecutingAssembly().ImageRuntimeVersion)

        Metadata.Serialize(metadataSection, False)

        metadataSection.Dispose()

        mainSection.Write(CByte(0))

        mainSection.Dispose()

        ' settings
        mainSection = New StreamSectionWriter(49, Me, writer)

        ' Settings are written without the models argument, so this section is the same whether or
        ' not models are chosen.
        Settings.Save(mainSection)

        mainSection.Dispose()

        ' identificationSources
        mainSection = New StreamSectionWriter(5, Me, writer)

        IdentificationSources.WriteIdentificationSource(mainSection, models)

        mainSection.Dispose()

        ' identificationSchemas
        mainSection = New StreamSectionWriter(50, Me, writer)

        IdentificationSchemas.WriteToStream(mainSection, models)

        mainSection.Dispose()

        ' identities
        mainSection = New StreamSectionWriter(6, Me, writer)

        Identities.Serialize(mainSection, models)

        mainSection.Dispose()

        ' classifications
        mainSection = New StreamSectionWriter(7, Me, writer)

        Classifications.Write(mainSection, models)

        mainSection.Dispose()

        ' appearances
        mainSection = New StreamSectionWriter(61, Me, writer)

        Appearances3D.Serialize(mainSection, models)

        mainSection.Dispose()

        mainSection = New StreamSectionWriter(68, Me, writer)

        Appearances2D.Write(mainSection, models)

        mainSection.Dispose()

        ' referenceGeometries
        mainSection = New StreamSectionWriter(11, Me, writer)

        ReferenceGeometries.SerializeBinary(mainSection, models)

        mainSection.Dispose()

        ' models
        mainSection = New StreamSectionWriter(80, Me, writer)

        Me.Models.Save(mainSection, models)

        mainSection.Dispose()

        WriteStrings(writer)

        ' end of stream
        writer.Write(CByte(0))

        Catch
            stream.Dispose()
            Throw
        End Try

        ' The writer is left undisposed because disposing a BinaryWriter also closes the stream.
        ' The stream is returned open and positioned after the final zero byte, and the caller
        ' must dispose it.
        Return stream
    End Function

    ''' <summary>
    ''' Merges another cube stream into the current stream. The original cube stream is intact, only additional changes are added.
    ''' </summary>
    ''' 
    ''' <param name="stream">
    ''' The stream to merge into the current one.
    ''' </param>
    ''' 
    ''' <param name="modelViewLoader">
    ''' A service that provides the model views for the assemblies.
    ''' </param>
    ''' 
    ''' <param name="validateReferencesInStream">
    ''' Include references in stream to validation during rebuilding.
    ''' </param>
    ''' 
    ''' <param name="dropInvalidReferencesInStream">
    ''' Remove invalid references from models.
    ''' </param>
    Public Sub MergeStream(stream As FileStream, modelViewLoader As IModelViewLoader, validateReferencesInStream As Boolean, dropInvalidReferencesInStream As Boolean)
        MergeStream(stream, modelViewLoader, validateReferencesInStream, dropInvalidReferencesInStream, Nothing)
    End Sub

#End Region

End Class
