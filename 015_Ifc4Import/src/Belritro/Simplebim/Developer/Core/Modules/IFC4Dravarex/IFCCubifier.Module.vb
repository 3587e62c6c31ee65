' Reads an IFC or zipped IFC file through the native IfcEngine and loads its contents into a model
' by way of CubeImporter. Prepare must run first: it settles the file to read, extracting a zip
' entry to a temporary file where needed. It then checks that the schema is IFC2x3 or IFC4, opens
' the native model and records the engine format. Cubify then passes the open model handle, the
' import options and the per-run dictionaries to CubeImporter. It records the schema in the model
' metadata, and in its Finally block it closes the native model and deletes any temporary copy.
' Progress events raised by the importer are raised again by this module under the same names.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.GeometryServices
Imports IfcCubeImport

Namespace Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
    ''' <summary>
    ''' BestFitMapping False with ThrowOnUnmappableChar makes interop marshalling throw on
    ''' characters that have no ANSI equivalent, rather than replacing them with a close match.
    ''' </summary>
    <BestFitMapping(False, ThrowOnUnmappableChar:=True)>
    Public Class IFCCubifier
        Implements IFileCubifierModule
        Implements IWithModuleConfiguration
        Implements IWithProgressReporting

        ''' <summary>
        ''' After Prepare this can hold the path of a temporary file extracted from a zip, not the
        ''' path the caller set.
        ''' </summary>
        Private m_sFileName As String
        Private m_sFileType As IfcFileType
        ''' <summary>
        ''' Holds the path of the schema .exp file handed to the engine, chosen by version in
        ''' OpenModelW.
        ''' </summary>
        Private m_sUnicodeFilename As String
        ''' <summary>
        ''' Native model handle returned by sdaiOpenModelBNUnicode; zero means the open failed.
        ''' </summary>
        Private m_lngModelID As Long
        Private m_Version As IfcVersion
        Private m_ifcData As GeometryImportOptions
        ''' <summary>
        ''' Both dictionaries are replaced with empty ones on every Prepare, so nothing carries over
        ''' from an earlier import.
        ''' </summary>
        Private m_IfcVersionSpecific As Dictionary(Of String, Boolean)
        Private m_IfcEntityProcessed As Dictionary(Of Long, Boolean)


#Region " IModule implementation "

        Public ReadOnly Property [Guid] As System.Guid Implements IModule.[Guid]
            Get
                Return New System.Guid("{67651CF2-BAE8-44b3-96B7-52E7B685D347}")
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IModule.Name
            Get
                Return "IFC 4.0 / IFC 2x3"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IModule.Description
            Get
                Return "Cubifies Building Information Models"
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements IModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
            Get
                Return True
            End Get
        End Property

#End Region

#Region " IFileCubifierModule implementation "

        Public ReadOnly Property FileFilter As String Implements IFileCubifierModule.FileFilter
            Get
                ' The description and the pattern list are separated by "|". Prepare lower-cases
                ' the extension itself, so a file named "X.IFCZIP" is still treated as a zip.
                Return "Industry Foundation Classes Files (*.ifc; *.ifcZIP)|*.ifc;*.ifczip"
            End Get
        End Property

        Public Property FileName As String Implements IFileCubifierModule.FileName
            Get
                Return m_sFileName
            End Get
            Set(value As String)
                m_sFileName = value
            End Set
        End Property

        ''' <summary>
        ''' Works out the file to read and its schema version, then opens the model. Returns Failed with
        ''' a message when the file is not IFC, has an unsupported version or cannot be opened.
        ''' </summary>
        Public Function Prepare() As PrepareResult Implements IFileCubifierModule.Prepare
            ' A file with no extension gives an empty string and becomes Unsupported. That type is
            ' not rejected here; such a file fails later, at the version check, unless its content
            ' reads as IFC.
            Dim sExt As String = New FileInfo(FileName).Extension.ToLowerInvariant()
            Select Case sExt
                Case ".ifc"
                    m_sFileType = IfcFileType.Ifc
                Case ".ifczip"
                    m_sFileType = IfcFileType.IfcZip
                Case Else
                    m_sFileType = IfcFileType.Unsupported
            End Select

            If m_sFileType = IfcFileType.IfcZip Then
                Dim zip As ZipStorer = ZipStorer.Open(FileName, FileAccess.Read)
                Try
                    Dim dir2 As List(Of ZipStorer.ZipFileEntry) = zip.ReadCentralDir()
                    ' Each entry overwrites FileName, so the model opened is the last entry in the
                    ' central directory; the copy of an earlier entry is deleted. An empty archive
                    ' leaves FileName on the zip itself.
                    For Each entry As ZipStorer.ZipFileEntry In dir2
                        DeleteTempFile()
                        ' The path comes from Cube.GetTempFile, so DeleteTempFile will recognise
                        ' it as temporary and remove it later.
                        FileName = Cube.GetTempFile(Nothing)
                        zip.ExtractFile(entry, FileName)
                    Next
                Finally
                    zip.Close()
                End Try
            End If

            ' Per-import state is reset here, so the same module instance can be prepared again
            ' for another file.
            m_TableType = TableType.Main
            ' The options take the configuration as it stands now; edits to Configuration must be
            ' made before Prepare to affect this import.
            m_ifcData = New GeometryImportOptions(m_Configuration)
            m_IfcVersionSpecific = New Dictionary(Of String, Boolean)
            m_IfcEntityProcessed = New Dictionary(Of Long, Boolean)

            ' When the version cannot be read, only an extracted temporary copy is deleted; a
            ' plain .ifc file chosen by the user is never a temp file and stays.
            If (Not Functions.TryGetIfcVersionFromFile(FileName, m_Version)) Then
                'Kein IFC
                DeleteTempFile()
                Return New PrepareResult(OperationResult.Failed, "Datei kann nicht geöffnet werden oder ist kein Industry Foundation Classes file.")
            Else
                ' The two empty cases are the accepted versions; any other version returns Failed.
                Select Case m_Version
                    Case IfcVersion.Ifc2x3
                    Case IfcVersion.Ifc4
                    Case Else
                        DeleteTempFile()
                        Return New PrepareResult(OperationResult.Failed,
                                                 "IFC-Version" & m_Version.ToString() &
                                                 " not supported.")
                End Select
            End If

            If (OpenModelW()) Then
                Return New PrepareResult(OperationResult.Succeeded, Nothing)
            Else
                Return New PrepareResult(OperationResult.Failed, "IFC-File cannot be opened (" & FileName)
            End If
        End Function

        ''' <summary>
        ''' Picks the schema file beside the executable by version, opens the model through the
        ''' engine and applies the format settings. Returns False only when the engine returns a
        ''' zero handle.
        ''' </summary>
        Private Function OpenModelW() As Boolean
            If (m_Version = IfcVersion.Ifc4) Then
                m_sUnicodeFilename = Global.My.Application.Info.DirectoryPath & "\IFC4.exp"
            ElseIf (m_Version = IfcVersion.Ifc2x3) Then
                m_sUnicodeFilename = Global.My.Application.Info.DirectoryPath & "\IFC2X3.exp"
            End If

            ' Both paths are passed as addresses of pinned strings. The pins are released right
            ' after the call, because the engine reads the strings only during it.
            m_lngModelID = IfcEngine.sdaiOpenModelBNUnicode(1, GetIntPtrFromStringW(FileName), GetIntPtrFromStringW(m_sUnicodeFilename))
            m_pinnedStrings.ForEach(Sub(handle) handle.Free())
            m_pinnedStrings.Clear()

            If (m_lngModelID = 0) Then Return False

            ' The mask is 46975 in every branch, and the setting depends on two options. With
            ' normals and P21 line numbers, setting is 37172; with normals only, it is 33076; with
            ' line numbers only, 4372; with neither, 276.
            Dim setting As Long = 0
            Dim mask As Long = 0
            If (m_ifcData.GetLoadNormals()) Then
                mask = 46975
                If (m_ifcData.GetP21LineNumbers()) Then
                    setting = 37172
                Else
                    setting = 33076
                End If
            Else
                mask = 46975
                If (m_ifcData.GetP21LineNumbers()) Then
                    setting = 4372
                Else
                    setting = 276
                End If
            End If

            ' Must run after a successful open, since it uses the handle just returned.
            IfcEngine.setFormat(m_lngModelID, setting, mask)

            Return True
        End Function

        ''' <summary>
        ''' The string stays pinned until the native call that reads the address has returned.
        ''' </summary>
        Private m_pinnedStrings As New List(Of GCHandle)

        ''' <summary>
        ''' Each call adds one pinned handle to m_pinnedStrings. Any caller other than OpenModelW
        ''' must free and clear them itself, or the strings stay pinned.
        ''' </summary>
        Private Function GetIntPtrFromStringW(ByVal value As Object) As Long
            Dim handle As GCHandle = GCHandle.Alloc(value, GCHandleType.Pinned)
            Dim address As Long = handle.AddrOfPinnedObject().ToInt64()
            m_pinnedStrings.Add(handle)
            Return address
        End Function

        ''' <summary>
        ''' Only files that Cube.IsTempFile recognises are deleted. Any exception from File.Delete
        ''' is swallowed, so cleanup cannot replace the result or exception of the caller.
        ''' </summary>
        Private Sub DeleteTempFile()
            If (Cube.IsTempFile(FileName)) Then
                Try
                    File.Delete(FileName)
                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Relies on the handle, options and version set by a successful Prepare. The Finally block
        ''' closes that handle, so Prepare must run again before another Cubify.
        ''' </summary>
        Public Sub Cubify(model As Model) Implements IFileCubifierModule.Cubify

            Dim converter As New CubeImporter
            ' Assigning to the WithEvents field connects the handlers below, which raise the
            ' importer's progress events as this module's own.
            If (TypeOf converter Is IWithProgressReporting) Then _
                Me._cubifierReporter = converter

            ' Only the two versions that Prepare accepts get a schema entry; any other value
            ' leaves the metadata unchanged.
            Select Case m_Version
                Case IfcVersion.Ifc4
                    model.Metadata.SetItem("IFC_Schema", "IFC4")
                Case IfcVersion.Ifc2x3
                    model.Metadata.SetItem("IFC_Schema", "IFC2X3")
            End Select

            Try
            ' FileName is the extracted temporary path for a zip, so the importer sees the inner
            ' file, not the archive.
            converter.ImportModel(model, m_ifcData, m_lngModelID, FileName,
                                  m_TableType, m_IfcVersionSpecific)

            model.Metadata.SetItem("Cubification_Timimg_table", "csv")

            If (m_ifcData.GetEncoding()) Then
                model.Metadata.SetItem("Encoding_Key", "Encoding_Value")
            End If

            Finally
            ' Runs whether or not ImportModel throws, so the native model is released and the
            ' temporary file is removed on failure as well.
            IfcEngine.cleanMemory(m_lngModelID, 4)
            IfcEngine.sdaiCloseModel(m_lngModelID)

            DeleteTempFile()

            End Try

            'Cache leeren
            model.Cube.PurgeStrings()

        End Sub

#End Region

#Region " IHasModuleConfiguration implementation "

        Private m_Configuration As ModuleConfiguration

        ''' <summary>
        ''' One configuration object lives for the whole module instance; callers reach it through
        ''' Configuration and change it in place.
        ''' </summary>
        Public Sub New()
            m_Configuration = New ModuleConfiguration()
        End Sub
        Private m_TableType As TableType
        Private m_CreateColorMaterials As Boolean
        Private m_basePath As String

        Private enc_unicode As Encoding
        Private enc_utf8 As Encoding

        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                Return m_Configuration
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Each constant is a distinct power of two, from 1 up to 32768, so any of them can be
        ''' combined with Or into one flag value without overlap.
        ''' </summary>
        Const TABLE_TYPE_MAIN As Long = 1
        Const TABLE_TYPE_ALL As Long = 2
        Const TABLE_TYPE_INVERTED As Long = 4

        Const HIERARCHY_OWNERHISTORY As Long = 8
        Const HIERARCHY_RELATIONS As Long = 16

        Const SCOPE_IFC As Long = 32
        Const SCOPE_PSET As Long = 64
        Const SCOPE_BONSAI As Long = 128
        Const SCOPE_COLORSTYLES As Long = 256
        Const SCOPE_BONSAI_GOLDEN As Long = 512

        Const EXTENT_ENTITYINSTANCES As Long = 1024
        Const EXTENT_REVERSEATTRIBUTES As Long = 2048
        Const EXTENT_PSETPROPS As Long = 4096
        Const EXTENT_UNIT As Long = 8192
        Const EXTENT_UNITPREFIX As Long = 16384
        Const EXTENT_COMMON As Long = 32768

#Region " IWithProgressReporting implementation "

        ''' <summary>
        ''' Set only in Cubify; until then no importer events reach this module.
        ''' </summary>
        WithEvents _cubifierReporter As IWithProgressReporting

        Public Event ProgressInfoChanged(text As String) Implements IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted() Implements IWithProgressReporting.ProgressSectionCompleted

        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                ' A new collection with a single "IFC" step is built on every read, so callers
                ' cannot change the module's own list.
                Dim steps As New ProgressStepCollection()
                steps.Add(New ProgressStep("IFC"))
                Return steps
            End Get
        End Property

        Public Event ProgressSectionStarted(sectionIndex As Integer, taskCount As Integer) Implements IWithProgressReporting.ProgressSectionStarted

        Public Event TaskStepsCompleted(count As Integer) Implements IWithProgressReporting.TaskStepsCompleted

        ''' <summary>
        ''' Each handler below raises the matching event of this module with the same arguments, so
        ''' listeners need not know about CubeImporter.
        ''' </summary>
        Private Sub _cubifierReporter_ProgressInfoChanged(text As String) Handles _cubifierReporter.ProgressInfoChanged
            RaiseEvent ProgressInfoChanged(text)
        End Sub

        Private Sub _cubifierReporter_ProgressSectionCompleted() Handles _cubifierReporter.ProgressSectionCompleted
            RaiseEvent ProgressSectionCompleted()
        End Sub

        Private Sub _cubifierReporter_ProgressSectionStarted(sectionIndex As Integer, taskCount As Integer) Handles _cubifierReporter.ProgressSectionStarted
            RaiseEvent ProgressSectionStarted(sectionIndex, taskCount)
        End Sub

        Private Sub _cubifierReporter_TaskStepsCompleted(count As Integer) Handles _cubifierReporter.TaskStepsCompleted
            RaiseEvent TaskStepsCompleted(count)
        End Sub

#End Region
    End Class

End Namespace
