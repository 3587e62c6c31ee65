' Imports an IFC or zipped IFC file into a data model in two steps that must run in order. Prepare
' works out the file type from its extension, unpacks a zip archive to a temporary file, reads the
' IFC version and opens the model in the native parser through ListAccessor. That call yields the
' model handle, and Prepare then sets its format, filter and segmentation. Cubify uses that
' handle, the version and the import settings to fill the model through a CubeBuilder, passing the
' builder's progress events on to this module's own listeners. Cubify then closes the model and
' removes the temporary file.
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Progress
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Decorations
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Schema.Kernel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Schema.Kernel.basics
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports ResourceStrings
Imports Interop
Imports ImportContexts

Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex

    ''' <summary>
    ''' Turns off best-fit mapping of Unicode characters during interop marshalling, and throws when
    ''' a character cannot be mapped.
    ''' </summary>
    <BestFitMapping(False, ThrowOnUnmappableChar:=True)>
    Public Class IFCCubifier
        Inherits IFileCubifierModule
        Implements IWithModuleConfiguration
        Implements IWithProgressReporting

#Region "Declarations"

        Private _ifcFileType As IfcFileType
        Private _outputFilename As String
        ''' <summary>
        ''' Handle returned by ListAccessor.OpenModel; zero means the open failed. Every later
        ''' ListAccessor call uses it, and Cubify closes it.
        ''' </summary>
        Private _ifcModelID As Long
        Private _ifcVersion As IfcVersion
        Private _importSettings As ImportSettings
        Dim _configuration As ModuleConfiguration
        ''' <summary>
        ''' Declared WithEvents so that the Handles clauses below receive the builder's progress
        ''' events once Cubify assigns the builder here.
        ''' </summary>
        Private WithEvents _cubifierReporter As IWithProgressReporting

#End Region

#Region "Properties"

        ''' <summary>
        ''' The module identifier is parsed from a string table entry; a malformed entry would make
        ''' the Guid constructor throw.
        ''' </summary>
        Public Overrides ReadOnly Property Guid() As System.Guid
            Get
                Return New System.Guid(StringTable.GetString(7608))
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return ModuleStrings.ifcmodule_name
            End Get
        End Property

        Public Overrides ReadOnly Property Description() As String
            Get
                Return ModuleStrings.ifcmodule_description
            End Get
        End Property

        Public Overrides ReadOnly Property Image As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Enabled As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property FileFilter() As String
            Get
                Return StringTable.GetString(7684)
            End Get
        End Property

        ''' <summary>
        ''' Prepare replaces this with the path of the extracted temporary file when the input is a
        ''' zip archive.
        ''' </summary>
        Public Overrides Property FileName As String

        ''' <summary>
        ''' Path given to CubeBuilder. For a zip archive it keeps the original archive path;
        ''' otherwise it equals FileName.
        ''' </summary>
        Private Property IfcTempFile As String

#End Region

#Region "Functions"

        ''' <summary>
        ''' Must succeed before Cubify is called, since it sets the version, the settings and the
        ''' model handle that Cubify relies on.
        ''' </summary>
        Public Overrides Function Prepare() As PrepareResult
            Dim ext = ""
            Dim info As New FileInfo(FileName)
            ext = info.Extension.ToLowerInvariant
            ' The extension includes its leading dot and is lowercased before comparison. An
            ' unmatched extension is treated like the third entry and does not stop Prepare, which
            ' goes on to version detection.
            Select Case ext
                Case StringTable.GetString(7736)
                    Me._ifcFileType = IfcFileType.Ifc
                Case StringTable.GetString(7748)
                    Me._ifcFileType = IfcFileType.IfcZip
                Case StringTable.GetString(7766)
                    Me._ifcFileType = IfcFileType.Unsupported
                Case Else
                    Me._ifcFileType = IfcFileType.Unsupported
            End Select
            If Me._ifcFileType.Equals(IfcFileType.IfcZip) Then
                Dim zip = ZipStorer.Open(FileName, FileAccess.Read)
                Try
                    ' Each entry is extracted in turn. With entries A and B: the first pass
                    ' extracts A to a new temporary file. The second pass deletes A's temporary
                    ' file and extracts B. FileName ends as B's temporary path, and the archive
                    ' itself is deleted only if Cube reports it as temporary.
                    Dim dir As List(Of ZipStorer.ZipFileEntry) = zip.ReadCentralDir
                    Me.IfcTempFile = FileName
                    For Each e As ZipStorer.ZipFileEntry In dir
                        Me.DeleteTempFile()
                        FileName = Cube.GetTempFile(Nothing)
                        zip.ExtractFile(e, FileName)
                    Next
                Finally
                    ' Closing in Finally releases the archive even when reading or extraction
                    ' throws.
                    zip.Close()
                End Try
            Else
                Me.IfcTempFile = FileName
            End If
            Me._importSettings = New ImportSettings(Me._configuration)
            Me._importSettings.SetShowLog(True)
            ' When no version can be read, the temporary file is removed before the error is
            ' returned.
            If Not Functions.TryGetIfcVersionFromFile(FileName, Me._ifcVersion) Then
                Me.DeleteTempFile()
                Return New PrepareResult(OperationResult.Error, StringTable.GetString(7784))
            End If
            ' Only IFC2x3 and IFC4 go on to the parser; any other version is reported in the error
            ' text.
            If Me._ifcVersion = IfcVersion.Ifc2X3 OrElse Me._ifcVersion = IfcVersion.Ifc4 Then
                If Not Me.TryPrepareIfc4File() Then
                    Return New PrepareResult(OperationResult.Error, String.Concat(StringTable.GetString(7926), FileName))
                Else
                    Return New PrepareResult(OperationResult.Success)
                End If
            Else
                Me.DeleteTempFile()
                Return New PrepareResult(OperationResult.Error, String.Concat(StringTable.GetString(7988), Me._ifcVersion.ToString(), StringTable.GetString(8058)))
            End If
        End Function

        ''' <summary>
        ''' Returns False only when the parser returns a zero model handle; the format, filter and
        ''' segmentation calls are made only for a non-zero handle.
        ''' </summary>
        Private Function TryPrepareIfc4File() As Boolean
            Dim tResult As Boolean
            Dim anEncoder = Encoding.Unicode
            Dim hFilename As GCHandle
            Dim hOutputFilename As GCHandle
            Dim aSourceEncoder = Encoding.UTF8
            If Me._ifcVersion = IfcVersion.Ifc4 Then
                ' The output path comes from a version-specific template filled with the input
                ' source's directory.
                Me._outputFilename = String.Format(StringTable.GetString(8130), InputSource.Info.DirectoryPath)
            ElseIf Me._ifcVersion = IfcVersion.Ifc2X3 Then
                Me._outputFilename = String.Format(StringTable.GetString(8184), InputSource.Info.DirectoryPath)
            End If
            Dim anOutputFilenameBuf = Encoding.Convert(aSourceEncoder, anEncoder, aSourceEncoder.GetBytes(Me._outputFilename))
            Dim sOutputFilename As String = anEncoder.GetString(anOutputFilenameBuf)
            '-----------------
            hFilename = Nothing
            hOutputFilename = Nothing
            ' Pin the file names and pass their addresses to the parser...
            '-----------------
            Me._ifcModelID = ListAccessor.OpenModel(1L, Ptr(hFilename, FileName), Ptr(hOutputFilename, Me._outputFilename))
            ' The handles are freed straight after OpenModel returns, so the pinned addresses are
            ' valid only for the duration of that call.
            hFilename.Free()
            hOutputFilename.Free()
            '-----------------
            If Me._ifcModelID = 0 Then
                tResult = False
            Else
                Dim nMask As Long = 0
                Dim nSetting As Long = 0
                ' The mask is the same in all four cases; only the setting changes. For example,
                ' with lines included and points excluded, the setting is 33076 under mask 46975.
                If Me._importSettings.IncludeLines() Then
                    nMask = 46975
                    If Me._importSettings.IncludePoints() Then
                        nSetting = 41268
                    Else
                        nSetting = 33076
                    End If
                Else
                    nMask = 46975
                    If Me._importSettings.IncludePoints() Then
                        nSetting = 4372
                    Else
                        nSetting = 276
                    End If
                End If
                ListAccessor.SetFormat(Me._ifcModelID, nSetting, nMask)
                ' Setting and mask are equal, so every bit selected by the mask is switched on.
                Dim nFilterMask As Long = 335544320
                Dim nFilterSetting As Long = 335544320
                ListAccessor.SetFilter(Me._ifcModelID, nFilterSetting, nFilterMask)
                Dim dMinimum As Double = 0
                Dim dDeviation As Double = 0.85
                Dim nSegments As Long = 55
                Dim nMaxSegments As Long = 100000
                ' With geometry generation off, the segment count becomes zero; deviation, minimum
                ' and maximum segments are passed unchanged.
                If Not Me._importSettings.GenerateGeometry() Then
                    nSegments = 0
                End If
                ListAccessor.SetSegmentation(Me._ifcModelID, nSegments, dDeviation, dMinimum, nMaxSegments)
                tResult = True
            End If
            Return tResult
        End Function

        ''' <summary>
        ''' Relies on Prepare having succeeded, because it uses the model handle, version and
        ''' settings set there.
        ''' </summary>
        Public Overrides Sub Cubify(ByVal model As DataCube.DataModel.Model)
            Dim builder As New CubeBuilder()
            ' Assigning the WithEvents field is what connects the relay handlers below to the
            ' builder.
            If TypeOf builder Is IWithProgressReporting Then
                Me._cubifierReporter = builder
            End If
            ' The metadata key depends on the IFC version; the value is the application's raw
            ' version. Other versions add no entry.
            Select Case Me._ifcVersion
                Case IfcVersion.Ifc2X3
                    model.Metadata.SetItem(StringTable.GetString(8264), Application.Version.RawVersion)
                Case IfcVersion.Ifc4
                    model.Metadata.SetItem(StringTable.GetString(8240), Application.Version.RawVersion)
            End Select
            Try
                builder.Cubify(model, Me._importSettings, Me._ifcModelID, Me.IfcTempFile, Me._ifcVersion)
                ' Recorded only when the build returns normally; the error entry is added only if
                ' the settings report IFC errors.
                model.Metadata.SetItem(StringTable.GetString(8292), StringTable.GetString(8318))
                If Me._importSettings.HasIfcErrors() Then
                    model.Metadata.SetItem(StringTable.GetString(600), StringTable.GetString(620))
                End If
            Finally
                ' In Finally, the log is printed, the model is closed and the temporary file is
                ' removed even when the build throws.
                ListAccessor.PrintLog(Me._ifcModelID, 4L)
                ListAccessor.CloseModel(Me._ifcModelID)
                Me.DeleteTempFile()
            End Try
            ' Runs only after a successful build, since an exception leaves the method before this
            ' line.
            model.Cube.PurgeStrings()
        End Sub

        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                Return Me._configuration
            End Get
        End Property

#End Region

#Region "Events"

        Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted

        Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted

        Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                ' Declares one progress section for the whole import.
                Return New ProgressStepCollection From {New ProgressStep(ModuleStrings.ifcmodule_reporting_import_ifc_file)}
            End Get
        End Property

#End Region

#Region "EventHandlers"

        ''' <summary>
        ''' Each handler re-raises the builder's event unchanged, so listeners of this module see
        ''' the builder's progress.
        ''' </summary>
        Private Sub _ProgressInfoChanged_Handler(ByVal text As String) Handles _cubifierReporter.ProgressInfoChanged
            RaiseEvent ProgressInfoChanged(text)
        End Sub

        Private Sub _ProgressSectionCompleted_Handler() Handles _cubifierReporter.ProgressSectionCompleted
            RaiseEvent ProgressSectionCompleted()
        End Sub

        Private Sub _ProgressSectionStarted_Handler(ByVal sectionIndex As Integer, ByVal taskCount As Integer) Handles _cubifierReporter.ProgressSectionStarted
            RaiseEvent ProgressSectionStarted(sectionIndex, taskCount)
        End Sub

        Private Sub _TaskStepsCompleted_Handler(ByVal count As Integer) Handles _cubifierReporter.TaskStepsCompleted
            RaiseEvent TaskStepsCompleted(count)
        End Sub

#End Region

#Region "Utils"

        ''' <summary>
        ''' Pins value and returns its address as a 64-bit integer. The handle is returned by
        ''' reference so that the caller can free it after the native call.
        ''' </summary>
        Private Function Ptr(ByRef handle As GCHandle, ByVal value As Object) As Long
            handle = GCHandle.Alloc(value, GCHandleType.Pinned)
            Return handle.AddrOfPinnedObject.ToInt64
        End Function

        ''' <summary>
        ''' Only a file that Cube reports as temporary is deleted, so a user's source file is left
        ''' alone. Deletion is best effort; any failure is ignored so the import still completes.
        ''' </summary>
        Private Sub DeleteTempFile()
            If Cube.IsTempFile(FileName) Then
                Try
                    File.Delete(FileName)
                Catch ex As System.Exception
                End Try
            End If
        End Sub

#End Region

    End Class

End Namespace
