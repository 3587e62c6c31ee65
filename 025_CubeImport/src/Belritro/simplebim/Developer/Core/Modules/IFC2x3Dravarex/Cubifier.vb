' Turns an IFC file into a data cube for the host in two calls, Prepare and then Cubify. Prepare
' resolves the input, extracting a zipped model to a temp file, and copies the module
' configuration into private settings. It then opens the model through the native IfcEngine and,
' unless the configured mode allows a direct import of a file within the size limit, lets the user
' pick object classes and building storeys in ObjectClassImportForm. Cubify passes the open model
' handle, the settings and the selections to GeometryCubeBuilder or DataCubeImporter. It then
' closes the model and removes any temp copy, including when the import throws. Progress events
' from whichever importer runs are re-raised as this module's own.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Common
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Runtime.Management
Imports Belritro.simplebim.Developer.Core.Runtime.Modularity

Imports BuildingObjectImport
Imports CubeImport
Imports IfcDataImport
Imports IfcImport

Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
    ''' <summary>
    ''' For any platform-invoke ANSI string marshalling in this class, a character with no ANSI
    ''' equivalent raises an exception instead of being replaced by a look-alike.
    ''' </summary>
    <BestFitMapping(False, ThrowOnUnmappableChar:=True)>
    Public Class Cubifier
        Implements IFileCubifierModule
        Implements IWithModuleConfiguration
        Implements IWithProgressReporting

#Region " Private fields, properties "

        ''' <summary>
        ''' Starts as the path set through FileName. For zipped input Prepare replaces it with the
        ''' temp file holding the extracted model, and Cubify passes that path to the importer and
        ''' deletes it afterwards.
        ''' </summary>
        Private _fileName As String
        Private _ifcFileType As IfcFileType
        Private _schemaFileName As String
        ''' <summary>
        ''' Native model handle from sdaiOpenModelBNUnicode, where zero means the open failed. It is
        ''' set in Prepare and released in Cubify.
        ''' </summary>
        Private _ifcModel As Long
        ''' <summary>
        ''' Entity names the user picked, used as a set because every value is False. It is rebuilt
        ''' empty on every Prepare and filled only by ApplyUserSelection.
        ''' </summary>
        Private _selectedEntryDic As Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Set of STEP line numbers of the picked storeys, kept the same way as _selectedEntryDic.
        ''' </summary>
        Private _buildingStoreyDic As Dictionary(Of Long, Boolean)

#End Region

#Region " Constants "

        ''' <summary>
        ''' Value-type selectors for native read calls. ReadP21FileName passes sdaiSTRING so the
        ''' header item comes back as a string pointer.
        ''' </summary>
        Private Const sdaiADB As Long = 1
        Private Const sdaiAGGR As Long = 2
        Private Const sdaiBINARY As Long = 3
        Private Const sdaiBOOLEAN As Long = 4
        Private Const sdaiENUM As Long = 5
        Private Const sdaiINSTANCE As Long = 6
        Private Const sdaiINTEGER As Long = 7
        Private Const sdaiLOGICAL As Long = 8
        Private Const sdaiREAL As Long = 9
        Private Const sdaiSTRING As Long = 10
        Private Const sdaiUNICODE As Long = 11

        ''' <summary>
        ''' Each PROP_ value is a distinct power of two from 1 to 32768, so several can be OR-ed
        ''' into one mask without overlapping.
        ''' </summary>
        Private Const PROP_TABLEPROPERTIES As Long = 1
        Private Const PROP_PROJECTSTRUCTURE As Long = 2
        Private Const PROP_ATTRIBUTES As Long = 4
        Private Const PROP_INVERSEATTRIBUTES As Long = 8
        Private Const PROP_UNROLLATTRIBUTES As Long = 16
        Private Const PROP_TAGDISPLAY As Long = 32
        Private Const PROP_UNIDISPLAY As Long = 64
        Private Const PROP_COMPLETENAMES As Long = 128
        Private Const PROP_ASPROPERTY As Long = 256
        Private Const PROP_PLACEMENTONTOPOFATTR As Long = 512
        Private Const PROP_SHOWPROPERTYSETNAME As Long = 1024
        Private Const PROP_INCLUDEEXTERNALLINKS As Long = 2048
        Private Const PROP_EMBEDDED_GEOMETRY_ONLY As Long = 4096
        Private Const PROP_EMBEDDED_RELATIONS_ONLY As Long = 8192
        Private Const PROP_INCLUDE_FULL_VALUE_ENUMERATION As Long = 16384
        Private Const PROP_USE_TABLE_NAME_SINNGLE_VALUES As Long = 32768

#End Region

#Region " Module settings "

        ''' <summary>
        ''' Exposed through Configuration and read only in Prepare, directly and through
        ''' IsIFCPropertySingleValue. A change made after Prepare has no effect on the import that
        ''' follows.
        ''' </summary>
        Private _moduleConfiguration As ModuleConfiguration
        Private _mapCompositeAttributeName As ColumnBase
        Private _complexPropertyCollectionsMerged As Boolean
        Private _parameterUnroll As Boolean
        Private _defineTemplate As Long
        Private _simpleEntityExportEnabled As Boolean
        Private _isSpecialCompositeEnabled As Boolean
        ''' <summary>
        ''' FullAccess unless any one of three configuration keys is present, which switches it to
        ''' MemoryStream. It is reset on every Prepare.
        ''' </summary>
        Private _tableType As TableType
        Private _mapMultipleInstanceRefsEnabled As Boolean
        Private _mapRelatedAttrAsPropertyEnabled As Boolean
        Private _exportOnlyGeometryRelatedEnabled As Boolean
        ''' <summary>
        ''' Filled from a ';'-separated setting, skipping empty items and repeats. Only the geometry
        ''' import receives this list and _rootEntityList.
        ''' </summary>
        Private _excludeAttributesList As List(Of String)
        Private _rootEntityList As List(Of String)
        Private _includeLinksToInstReferencesEnabled As Boolean
        Private _simpleEntityWithRepeatedMultipleRefsEnabled As Boolean
        Private _includeAllFullValueEnumerationsEnabled As Boolean
        Private _mapSubtypesValuesEnabled As Boolean
        ''' <summary>
        ''' Three offsets at indexes 0 to 2, passed only to the geometry import.
        ''' </summary>
        Private _offsetValues As Double()
        Private _composeEntityInstanceReference As Boolean
        Private _mapAggregationBoundariesEnabled As Boolean
        Private _mapGeometryIDEnabled As Boolean
        Private _unicodeEnabled As Boolean
        ''' <summary>
        ''' Read from the configuration or taken from a default in Prepare, then overwritten by the
        ''' dialog choice. Cubify picks the importer by comparing it with fixed resource strings.
        ''' </summary>
        Private _importMode As String

        Private _encodingFrom As System.Text.Encoding
        Private _encodingTo As System.Text.Encoding

#End Region

#Region " Progress reporting "

        ''' <summary>
        ''' Declared WithEvents so the handlers at the end of the class attach to whatever importer
        ''' Cubify assigns here. Assigning a new one detaches them from the previous one.
        ''' </summary>
        Private WithEvents _cubifierReporter As IWithProgressReporting

#End Region

        ''' <summary>
        ''' New Double(2) creates three elements, all zero, so the offsets stay zero unless the
        ''' offset setting parses.
        ''' </summary>
        Public Sub New()
            _moduleConfiguration = New ModuleConfiguration()
            _offsetValues = New Double(2) {}
        End Sub

#Region " IFileCubifierModule Implementations "

        Public ReadOnly Property Guid As System.Guid Implements IFileCubifierModule.Guid
            Get
                Return New System.Guid(StringResources.StringResources.GetString(54))
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IFileCubifierModule.Name
            Get
                Return StringResources.StringResources.GetString(130)
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IFileCubifierModule.Description
            Get
                Return StringResources.StringResources.GetString(156)
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements IFileCubifierModule.Image
            Get
                Return Global.My.Resources.iailogo_32
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements IFileCubifierModule.Enabled
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property FileFilter As String Implements IFileCubifierModule.FileFilter
            Get
                Return StringResources.StringResources.GetString(254)
            End Get
        End Property

        ''' <summary>
        ''' Prepare may overwrite this with a temp path for zipped input, so reading it after
        ''' Prepare can return the extracted copy rather than the path that was set.
        ''' </summary>
        Public Property FileName As String Implements IFileCubifierModule.FileName
            Get
                Return _fileName
            End Get
            Set(value As String)
                _fileName = value
            End Set
        End Property

        ''' <summary>
        ''' Must run before Cubify, because it opens the model and sets every field Cubify reads. It
        ''' returns Failed when the model can't be opened or when the header check on the direct
        ''' path fails, Cancelled when the dialog is cancelled, and Success otherwise.
        ''' </summary>
        Public Function Prepare() As PrepareResult Implements IFileCubifierModule.Prepare
            Dim fileTooLarge As Boolean
            Dim maxFileSize As Long = -1

            Dim objectClassNames As New List(Of String)
            Dim objectClassListDic As New Dictionary(Of String, String)
            Dim storeyNames As New List(Of String)
            Dim buildingStoreyDic As New Dictionary(Of String, Long)
            Dim showDialog As Boolean = False
            Dim schemaName As String = Nothing
            Dim fileInfo As New FileInfo(_fileName)

            ' The extension only decides whether the input is unpacked as a zip. Input marked
            ' Unsupported still goes on to be opened as it is.
            Select Case fileInfo.Extension.ToLowerInvariant()
                Case StringResources.StringResources.GetString(296)
                    _ifcFileType = IfcFileType.Ifc
                Case StringResources.StringResources.GetString(308)
                    _ifcFileType = IfcFileType.IfcZip
                Case StringResources.StringResources.GetString(326)
                    _ifcFileType = IfcFileType.Unsupported
                Case Else
                    _ifcFileType = IfcFileType.Unsupported
            End Select

            ' The archive is closed in Finally even when reading or extraction throws. With an
            ' empty central directory the loop does nothing, and _fileName still names the archive
            ' itself.
            If _ifcFileType = IfcFileType.IfcZip Then
                Dim zip As ZipStorer = ZipStorer.Open(_fileName, FileAccess.Read)
                Try
                    Dim zipEntries As List(Of ZipStorer.ZipFileEntry) = zip.ReadCentralDir()
                    For Each entry As ZipStorer.ZipFileEntry In zipEntries
                        ' Each entry goes to a fresh temp file and _fileName is reassigned every time,
                        ' so the model opened later is the last entry in the central directory; the
                        ' copy of an earlier entry is deleted.
                        DeleteTempFile()
                        _fileName = Cube.GetTempFile(Nothing)
                        zip.ExtractFile(entry, _fileName)
                    Next
                Finally
                    zip.Close()
                End Try
                fileInfo = New FileInfo(_fileName)
            End If

            ' Default table type. The three checks further down can only switch it to
            ' MemoryStream.
            _tableType = TableType.FullAccess

            ' Without a limit configured, maxFileSize stays -1 and fileTooLarge stays False.
            ' Refresh makes Length report the file's current size.
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(344)) Then
                maxFileSize = CLng(_moduleConfiguration.Item(StringResources.StringResources.GetString(364)).Value)
                fileInfo.Refresh()
                ' For a zip, fileInfo is the extracted model, not the archive. The limit is in
                ' decimal megabytes: a 250,000,000-byte file gives 250.0, which is too large when
                ' the setting is below 250.
                If fileInfo.Length / 1000000.0 > maxFileSize Then
                    fileTooLarge = True
                End If
            Else
                fileTooLarge = False
            End If

            ' Without the setting, a default mode from the resources is used.
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(384)) Then
                _importMode = _moduleConfiguration.Item(StringResources.StringResources.GetString(398)).Value
            Else
                _importMode = StringResources.StringResources.GetString(412)
            End If

            ' Unicode is enabled only when the setting equals one specific resource value. Any
            ' other value, or no setting at all, leaves it off.
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(424)) Then
                Select Case _moduleConfiguration.Item(StringResources.StringResources.GetString(444)).Value
                    Case StringResources.StringResources.GetString(464)
                        _unicodeEnabled = True
                    Case Else
                        _unicodeEnabled = False
                End Select
            Else
                _unicodeEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(484)) Then
                _simpleEntityExportEnabled = True
            Else
                _simpleEntityExportEnabled = False
            End If

            ' Unlike the flags set from whether a key is present, this flag and
            ' _composeEntityInstanceReference go through IsIFCPropertySingleValue. A stored value
            ' therefore turns them on unless it is the one off-value.
            _isSpecialCompositeEnabled = IsIFCPropertySingleValue(StringResources.StringResources.GetString(510))
            _complexPropertyCollectionsMerged = _moduleConfiguration.Contains(StringResources.StringResources.GetString(544))
            _parameterUnroll = _moduleConfiguration.Contains(StringResources.StringResources.GetString(568), StringResources.StringResources.GetString(598))

            ' Any one of these three keys is enough to select MemoryStream. A later check never
            ' switches it back.
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(634)) Then
                _tableType = TableType.MemoryStream
            End If
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(666)) Then
                _tableType = TableType.MemoryStream
            End If
            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(694)) Then
                _tableType = TableType.MemoryStream
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(734)) Then
                _mapMultipleInstanceRefsEnabled = True
            Else
                _mapMultipleInstanceRefsEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(754)) Then
                _mapRelatedAttrAsPropertyEnabled = True
            Else
                _mapRelatedAttrAsPropertyEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(794)) Then
                _exportOnlyGeometryRelatedEnabled = True
            Else
                _exportOnlyGeometryRelatedEnabled = False
            End If

            _composeEntityInstanceReference = IsIFCPropertySingleValue(StringResources.StringResources.GetString(848))

            Dim listText As String = Nothing
            Dim values As String()
            _excludeAttributesList = New List(Of String)
            ' Example: "A;;B;A" splits into A, empty, B, A and yields the list A, B. The same
            ' listText variable is reused for the root entity list below.
            If _moduleConfiguration.TryGetValue(StringResources.StringResources.GetString(874), listText) Then
                values = listText.Split(";"c)
                For Each val As String In values
                    If Not String.IsNullOrEmpty(val) AndAlso
                        Not _excludeAttributesList.Contains(val) Then _excludeAttributesList.Add(val)
                Next
            End If

            _rootEntityList = New List(Of String)
            ' Parsed like the exclude list, so empty items and repeats are dropped and
            ' first-appearance order is kept.
            If _moduleConfiguration.TryGetValue(StringResources.StringResources.GetString(906), listText) Then
                values = listText.Split(";"c)
                For Each val As String In values
                    If Not String.IsNullOrEmpty(val) AndAlso
                        Not _rootEntityList.Contains(val) Then _rootEntityList.Add(val)
                Next
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(966)) Then
                _includeLinksToInstReferencesEnabled = True
            Else
                _includeLinksToInstReferencesEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(1000)) Then
                _simpleEntityWithRepeatedMultipleRefsEnabled = True
            Else
                _simpleEntityWithRepeatedMultipleRefsEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(1042)) Then
                _includeAllFullValueEnumerationsEnabled = True
            Else
                _includeAllFullValueEnumerationsEnabled = False
            End If

            If _moduleConfiguration.Contains(StringResources.StringResources.GetString(1088)) Then
                _mapSubtypesValuesEnabled = True
            Else
                _mapSubtypesValuesEnabled = False
            End If

            Dim offsetText As String = String.Empty
            Dim offsetParsed As Boolean = False
            ' Expects three ';'-separated numbers. AndAlso stops at the first failure, so earlier
            ' slots may already hold parsed values, and the reset zeroes all three. Example:
            ' "1.5;2;x" parses 1.5 and 2, fails on x, and ends as 0, 0, 0. Without the key, the
            ' values from the constructor or an earlier Prepare are kept.
            If _moduleConfiguration.TryGetValue(StringResources.StringResources.GetString(1142), offsetText) Then
                Dim offsetParts As String() = offsetText.Split(";"c)
                If Application.TryGetDoubleFromString(offsetParts(0), _offsetValues(0)) AndAlso
                    Application.TryGetDoubleFromString(offsetParts(1), _offsetValues(1)) AndAlso
                    Application.TryGetDoubleFromString(offsetParts(2), _offsetValues(2)) Then
                    offsetParsed = True
                End If
                If Not offsetParsed Then
                    _offsetValues(0) = 0
                    _offsetValues(1) = 0
                    _offsetValues(2) = 0
                End If
            End If

            Dim aggregationValue As String = String.Empty
            ' Aggregation boundaries are on by default, and only either of two specific values
            ' switches them off.
            _mapAggregationBoundariesEnabled = True
            If _moduleConfiguration.TryGetValue(StringResources.StringResources.GetString(1176), aggregationValue) Then
                Select Case aggregationValue
                    Case StringResources.StringResources.GetString(1218), StringResources.StringResources.GetString(1238)
                        _mapAggregationBoundariesEnabled = False
                End Select
            End If

            _mapGeometryIDEnabled = _moduleConfiguration.Contains(StringResources.StringResources.GetString(1250))

            ' The selections are cleared on every Prepare. A direct import, or choosing all
            ' objects in the dialog, therefore passes empty maps to the importer.
            _selectedEntryDic = New Dictionary(Of String, Boolean)
            _buildingStoreyDic = New Dictionary(Of Long, Boolean)

            ' Direct path: a matching mode and a file within the size limit skip the dialog, but
            ' the header must then pass ReadP21FileName. An oversized file always takes the dialog
            ' path, whatever the mode.
            If _importMode = StringResources.StringResources.GetString(1282) AndAlso Not fileTooLarge Then
                If Not OpenIFCModel() Then
                    Return New PrepareResult(OperationResult.Failed, StringResources.StringResources.GetString(1294) & _fileName)
                End If
                ' A Nothing schemaName means the header item was missing. Otherwise the item was
                ' found but did not match, and its text goes into the message.
                If Not ReadP21FileName(schemaName) Then
                    If schemaName Is Nothing Then
                        Return New PrepareResult(OperationResult.Failed, StringResources.StringResources.GetString(1480))
                    End If
                    Return New PrepareResult(OperationResult.Failed, StringResources.StringResources.GetString(1356) & schemaName & StringResources.StringResources.GetString(1426))
                End If
            Else
                ' Dialog path with two progress steps, and no header check is made here. The total
                ' is the number of candidate class names, because GetObjectClassList calls
                ' Progress.Forward once per name. The first step completes once the model is open.
                showDialog = True
                Dim steps As New ProgressStepCollection
                steps.Add(New ProgressStep(StringResources.StringResources.GetString(1622)))
                steps.Add(New ProgressStep(StringResources.StringResources.GetString(1660)))
                Application.Progress.Start(StringResources.StringResources.GetString(1726), GetObjectClassNames().Count, steps)
                If Not OpenIFCModel() Then
                    Return New PrepareResult(OperationResult.Failed, StringResources.StringResources.GetString(1836) & _fileName)
                End If
                Application.Progress.StepComplete()
            End If

            ' showDialog is True only on the dialog path, so the model is already open here.
            If showDialog Then
                Dim importForm As New ObjectClassImportForm()
                ' A mode not listed here leaves the form in whatever dialog mode it was created
                ' with.
                Select Case _importMode
                    Case StringResources.StringResources.GetString(1898)
                        importForm.SetDialogMode(ObjectClassImportForm.DialogMode.Standard)
                    Case StringResources.StringResources.GetString(1910)
                        importForm.SetDialogMode(ObjectClassImportForm.DialogMode.Standard)
                    Case StringResources.StringResources.GetString(1930)
                        importForm.SetDialogMode(ObjectClassImportForm.DialogMode.Extended)
                End Select

                ' Class keys are display labels whose values are entity names, and storey keys are
                ' names whose values are STEP line numbers. Progress is ended before the modal
                ' dialog opens.
                objectClassListDic = GetObjectClassList()
                buildingStoreyDic = GetBuildingStoreyDic()

                For Each objectClass As String In objectClassListDic.Keys
                    objectClassNames.Add(objectClass)
                Next
                For Each storey As String In buildingStoreyDic.Keys
                    storeyNames.Add(storey)
                Next

                Application.Progress.Done()

                If _importMode = StringResources.StringResources.GetString(1942) Then
                    importForm.SelectFilter(StringResources.StringResources.GetString(1954))
                Else
                    importForm.ResetFilter()
                End If

                importForm.SetObjectClasses(objectClassNames)
                importForm.SetBuildingStoreys(storeyNames)
                ' The local lists are emptied once the form has them. ApplyUserSelection refills
                ' them ByRef with the user's choice.
                objectClassNames.Clear()
                storeyNames.Clear()
                importForm.ShowDialog()

                ' Each accepted choice rewrites _importMode to a value Cubify switches on. Only
                ' the two selected-objects choices fill _selectedEntryDic and _buildingStoreyDic,
                ' while AllObjects leaves them empty.
                Select Case importForm.GetFilterCriteria()
                    Case ObjectClassImportForm.FilterCriteria.Cancel
                        Return New PrepareResult(OperationResult.Cancelled, Nothing)
                    Case ObjectClassImportForm.FilterCriteria.AllObjects
                        _importMode = StringResources.StringResources.GetString(2416)
                    Case ObjectClassImportForm.FilterCriteria.SelectedObjects
                        _importMode = StringResources.StringResources.GetString(2428)
                        ApplyUserSelection(importForm, objectClassNames, objectClassListDic, storeyNames, buildingStoreyDic)
                    Case ObjectClassImportForm.FilterCriteria.SelectedObjectsAndStoreys
                        _importMode = StringResources.StringResources.GetString(2440)
                        ApplyUserSelection(importForm, objectClassNames, objectClassListDic, storeyNames, buildingStoreyDic)
                End Select
            End If

            Return New PrepareResult(OperationResult.Success, Nothing)
        End Function

        ''' <summary>
        ''' Expects Prepare to have returned Success, since it uses the open _ifcModel and the
        ''' settings Prepare stored.
        ''' </summary>
        Public Sub Cubify(model As Model) Implements IFileCubifierModule.Cubify
            ' If _importMode matches none of these cases, nothing is imported, but the model is
            ' still closed and the temp file removed below, as it is when the import throws.
            Try
            Select Case _importMode
                Case StringResources.StringResources.GetString(2608)
                    ' The geometry builder gets the full set of settings, including the exclusion
                    ' and root lists, the offsets and geometry ID mapping. The data importers
                    ' below get a shorter list.
                    Dim geometryBuilder As New GeometryCubeBuilder()
                    ' Assigning _cubifierReporter hooks up the WithEvents handlers, so the
                    ' importer's progress is re-raised by this module while ImportModel runs.
                    If TypeOf geometryBuilder Is IWithProgressReporting Then
                        _cubifierReporter = geometryBuilder
                    End If
                    geometryBuilder.ImportModel(model, _ifcModel, _fileName, False, _unicodeEnabled, _parameterUnroll, _complexPropertyCollectionsMerged, _simpleEntityExportEnabled, _isSpecialCompositeEnabled, _tableType, _selectedEntryDic, _buildingStoreyDic, _mapMultipleInstanceRefsEnabled, _mapRelatedAttrAsPropertyEnabled, _includeLinksToInstReferencesEnabled, _simpleEntityWithRepeatedMultipleRefsEnabled, _includeAllFullValueEnumerationsEnabled, _mapSubtypesValuesEnabled, _excludeAttributesList, _rootEntityList, _offsetValues, _composeEntityInstanceReference, _mapAggregationBoundariesEnabled, _mapGeometryIDEnabled)
                    model.Metadata.SetItem(StringResources.StringResources.GetString(2620), StringResources.StringResources.GetString(2646))
                Case StringResources.StringResources.GetString(2658)
                    Dim dataImporter As New DataCubeImporter()
                    If TypeOf dataImporter Is IWithProgressReporting Then
                        _cubifierReporter = dataImporter
                    End If
                    ' The two data branches differ only in the fourth argument, False here and
                    ' True below, and in the metadata item they write.
                    dataImporter.ImportModel(model, _ifcModel, _fileName, False, _unicodeEnabled, _parameterUnroll, _complexPropertyCollectionsMerged, _simpleEntityExportEnabled, _isSpecialCompositeEnabled, _tableType, _selectedEntryDic, _buildingStoreyDic, _mapMultipleInstanceRefsEnabled)
                    model.Metadata.SetItem(StringResources.StringResources.GetString(2678), StringResources.StringResources.GetString(2704))
                Case StringResources.StringResources.GetString(2724)
                    Dim dataImporter As New DataCubeImporter()
                    If TypeOf dataImporter Is IWithProgressReporting Then
                        _cubifierReporter = dataImporter
                    End If
                    dataImporter.ImportModel(model, _ifcModel, _fileName, True, _unicodeEnabled, _parameterUnroll, _complexPropertyCollectionsMerged, _simpleEntityExportEnabled, _isSpecialCompositeEnabled, _tableType, _selectedEntryDic, _buildingStoreyDic, _mapMultipleInstanceRefsEnabled)
                    model.Metadata.SetItem(StringResources.StringResources.GetString(2736), StringResources.StringResources.GetString(2762))
            End Select

            ' Written after whichever branch ran, even when none matched, as long as Unicode was
            ' enabled in Prepare.
            If _unicodeEnabled Then
                model.Metadata.SetItem(StringResources.StringResources.GetString(2774), StringResources.StringResources.GetString(2794))
            End If

            Finally
            ' The native handle is cleaned and closed before the file it was opened from is
            ' deleted.
            IfcEngine.cleanMemory(_ifcModel, 4)
            IfcEngine.sdaiCloseModel(_ifcModel)

            DeleteTempFile()
            End Try

            ' Outside Finally, so it runs only when the import finished without an exception.
            model.Cube.PurgeStrings()
        End Sub

        ''' <summary>
        ''' The Cube.IsTempFile check keeps a path that is not reported as temporary from being
        ''' removed. A failed delete is ignored, so this cleanup does not raise from inside Cubify's
        ''' Finally.
        ''' </summary>
        Private Sub DeleteTempFile()
            If Cube.IsTempFile(_fileName) Then
                Try
                    File.Delete(_fileName)
                Catch ex As Exception
                End Try
            End If
        End Sub

#End Region

#Region " Module specific methods "

        ''' <summary>
        ''' Reads a setting as a switch. A stored value turns it on unless it equals one particular
        ''' resource string. If no value comes back but the key is still reported as present, the
        ''' switch is on; otherwise it is off.
        ''' </summary>
        Private Function IsIFCPropertySingleValue(metadataName As String) As Boolean
            Dim propertyValue As String = String.Empty

            If _moduleConfiguration.TryGetValue(metadataName, propertyValue) Then
                If propertyValue = StringResources.StringResources.GetString(2460) Then
                    Return False
                Else
                    Return True
                End If
            Else
                If _moduleConfiguration.Contains(metadataName) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' The schema path is the module's directory joined directly to a resource string, with no
        ''' separator added here. Both paths are pinned through GetNamePointer and passed to the
        ''' native open as addresses of their UTF-16 characters. Every pin is freed right after the
        ''' call returns.
        ''' </summary>
        Private Function OpenIFCModel() As Boolean
            _schemaFileName = String.Concat(ModuleHost.Current.Info.DirectoryPath, StringResources.StringResources.GetString(2470))
            _ifcModel = IfcEngine.sdaiOpenModelBNUnicode(1, GetNamePointer(_fileName), GetNamePointer(_schemaFileName))
            _pinnedNames.ForEach(Sub(handle) handle.Free())
            _pinnedNames.Clear()

            ' Zero is the failure value, which Prepare turns into a Failed result.
            If _ifcModel = 0 Then
                Return False
            End If

            ' Post-processing is switched on only for geometry-only export and is never switched
            ' off here.
            If _exportOnlyGeometryRelatedEnabled Then
                IfcEngine.setPostProcessing(_ifcModel, True)
            End If

            ' The filter value is the same either way, and only format varies. Simple entity
            ' export adds &H8020 to the base (&H114 becomes &H8134), and composed references add
            ' &H1000 (&H114 becomes &H1114), so both together give &H9134.
            Dim formatOWLFilter As Long = 0
            Dim format As Long = 0
            If _simpleEntityExportEnabled Then
                formatOWLFilter = &HB77F
                If _composeEntityInstanceReference Then
                    format = &H9134
                Else
                    format = &H8134
                End If
            Else
                formatOWLFilter = &HB77F
                If _composeEntityInstanceReference Then
                    format = &H1114
                Else
                    format = &H114
                End If
            End If
            IfcEngine.setFormat(_ifcModel, format, formatOWLFilter)

            Return True
        End Function

        ''' <summary>
        ''' Reads header item 9, element 0, as a string pointer, where zero means the item is
        ''' absent. Returns True only when the upper-cased text equals one resource string. The text
        ''' found is returned ByRef even on a mismatch so Prepare can show it, and it is Nothing
        ''' when absent.
        ''' </summary>
        Private Function ReadP21FileName(ByRef instanceReference As String) As Boolean
            Dim uValue As Long = 0

            IfcEngine.GetSPFFHeaderItem(_ifcModel, 9, 0, sdaiSTRING, uValue)
            If uValue <> 0 Then
                instanceReference = ClassificationWriter.AnsiPointerToString(uValue)
                If instanceReference.ToUpper() = StringResources.StringResources.GetString(2520) Then
                    Return True
                End If
                Return False
            End If

            instanceReference = Nothing
            Return False
        End Function

        ''' <summary>
        ''' Replaces both ByRef lists with the form's selections, then rebuilds the two selection
        ''' maps. A label starting with a particular resource prefix adds two fixed entity names;
        ''' any other label is looked up in objectClasslistDic to get its entity name. Only the keys
        ''' matter, since every value is False.
        ''' </summary>
        Private Sub ApplyUserSelection(importForm As ObjectClassImportForm, ByRef objectClassNames As List(Of String), objectClasslistDic As Dictionary(Of String, String), ByRef storeyNames As List(Of String), buildingStoreyDic As Dictionary(Of String, Long))
            objectClassNames = importForm.GetSelectedObjectClasses()
            storeyNames = importForm.GetSelectedBuildingStoreys()

            _selectedEntryDic = New Dictionary(Of String, Boolean)
            For Each objectClass As String In objectClassNames
                If objectClass.StartsWith(StringResources.StringResources.GetString(2536)) Then
                    _selectedEntryDic.Add(StringResources.StringResources.GetString(2548), False)
                    _selectedEntryDic.Add(StringResources.StringResources.GetString(2590), False)
                Else
                    _selectedEntryDic.Add(objectClasslistDic(objectClass), False)
                End If
            Next

            _buildingStoreyDic = New Dictionary(Of Long, Boolean)
            ' Storey names map back to STEP line numbers. The suffixed keys made by
            ' GetBuildingStoreyDic keep storeys with the same name apart.
            For Each storey As String In storeyNames
                _buildingStoreyDic.Add(buildingStoreyDic(storey), False)
            Next
        End Sub

        ''' <summary>
        ''' Builds the dialog's class list, mapping a display label with its instance count to the
        ''' entity name and leaving out classes with no instances. The first entry adds up the
        ''' members of two extents under one label. Progress moves forward once per name from
        ''' GetObjectClassNames, matching the total set in Prepare.
        ''' </summary>
        Private Function GetObjectClassList() As Dictionary(Of String, String)
            Dim objectClassListDic As Dictionary(Of String, String) = New Dictionary(Of String, String)

            ' TrimStart with this array strips any leading run of the characters I, f and c in any
            ' order, not an exact prefix. A name starting "Ifc" loses those three letters, and one
            ' starting "Ifcf" would lose four.
            Dim punion(2) As Char
            punion(0) = CChar("I")
            punion(1) = CChar("f")
            punion(2) = CChar("c")

            Dim objectCount As Long = 0
            Dim objectExtent As Long = 0
            objectExtent = IfcEngine.sdaiGetEntityExtentBN(_ifcModel, StringResources.StringResources.GetString(2814))
            objectCount = IfcEngine.sdaiGetMemberCount(objectExtent)
            objectExtent = 0
            objectExtent = IfcEngine.sdaiGetEntityExtentBN(_ifcModel, StringResources.StringResources.GetString(2832))
            objectCount = objectCount + IfcEngine.sdaiGetMemberCount(objectExtent)
            If objectCount > 0 Then
                objectClassListDic.Add(String.Format(StringResources.StringResources.GetString(2874), objectCount), StringResources.StringResources.GetString(2898))
            End If
            For Each className As String In GetObjectClassNames()
                objectCount = 0
                objectExtent = 0
                ' The name is upper-cased only for the extent lookup. The original casing is kept
                ' as the dictionary value.
                objectExtent = IfcEngine.sdaiGetEntityExtentBN(_ifcModel, className.ToUpper)
                objectCount = IfcEngine.sdaiGetMemberCount(objectExtent)
                If objectCount > 0 Then
                    objectClassListDic.Add(String.Format(StringResources.StringResources.GetString(2910), className.TrimStart(punion), objectCount), className)
                End If
                Application.Progress.Forward()
            Next
            Return objectClassListDic
        End Function

        ''' <summary>
        ''' Maps each storey's display name to its STEP line number by reading the extent with
        ''' engiGetAggrElement at indexes 0 to count - 1. A missing or empty name becomes a default
        ''' label.
        ''' </summary>
        Private Function GetBuildingStoreyDic() As Dictionary(Of String, Long)
            Dim buildingStoreyDic As Dictionary(Of String, Long) = New Dictionary(Of String, Long)
            Dim entityInstanceLine As Long = 0
            Dim storeyName As String = String.Empty
            Dim entityInstance As Long
            Dim aggrMemberCount As Long = 0
            Dim entityExtent As Long = 0
            entityExtent = IfcEngine.sdaiGetEntityExtentBN(_ifcModel, StringResources.StringResources.GetString(2932).ToUpper)
            aggrMemberCount = IfcEngine.sdaiGetMemberCount(entityExtent)
            If aggrMemberCount > 0 Then
                While entityInstanceLine < aggrMemberCount
                    IfcEngine.engiGetAggrElement(entityExtent, entityInstanceLine, IfcEngine.sdaiINSTANCE, entityInstance)
                    storeyName = ClassificationWriter.ReadNamedAttribute(entityInstance, StringResources.StringResources.GetString(2970), _unicodeEnabled)
                    If storeyName = "" OrElse storeyName = Nothing Then
                        storeyName = StringResources.StringResources.GetString(2982)
                    End If
                    If buildingStoreyDic.ContainsKey(storeyName) Then
                        buildingStoreyDic.Add(storeyName & StringResources.StringResources.GetString(3024) & IfcEngine.internalGetP21Line(entityInstance).ToString & StringResources.StringResources.GetString(3042), IfcEngine.internalGetP21Line(entityInstance))
                    Else
                        buildingStoreyDic.Add(storeyName, IfcEngine.internalGetP21Line(entityInstance))
                    End If
                    entityInstanceLine = entityInstanceLine + 1
                End While
            End If
            Return buildingStoreyDic
        End Function

        ''' <summary>
        ''' Fixed list of 52 candidate class names, built anew on each call. Its Count sets the
        ''' progress total in Prepare, and GetObjectClassList queries one extent per entry.
        ''' </summary>
        Private Function GetObjectClassNames() As List(Of String)
            Dim objectClassList As New List(Of String)
            objectClassList.Add(StringResources.StringResources.GetString(3048))
            objectClassList.Add(StringResources.StringResources.GetString(3096))
            objectClassList.Add(StringResources.StringResources.GetString(3134))
            objectClassList.Add(StringResources.StringResources.GetString(3174))
            objectClassList.Add(StringResources.StringResources.GetString(3196))
            objectClassList.Add(StringResources.StringResources.GetString(3230))
            objectClassList.Add(StringResources.StringResources.GetString(3248))
            objectClassList.Add(StringResources.StringResources.GetString(3298))
            objectClassList.Add(StringResources.StringResources.GetString(3320))
            objectClassList.Add(StringResources.StringResources.GetString(3346))
            objectClassList.Add(StringResources.StringResources.GetString(3378))
            objectClassList.Add(StringResources.StringResources.GetString(3396))
            objectClassList.Add(StringResources.StringResources.GetString(3420))
            objectClassList.Add(StringResources.StringResources.GetString(3442))
            objectClassList.Add(StringResources.StringResources.GetString(3460))
            objectClassList.Add(StringResources.StringResources.GetString(3480))
            objectClassList.Add(StringResources.StringResources.GetString(3504))
            objectClassList.Add(StringResources.StringResources.GetString(3522))
            objectClassList.Add(StringResources.StringResources.GetString(3552))
            objectClassList.Add(StringResources.StringResources.GetString(3570))
            objectClassList.Add(StringResources.StringResources.GetString(3588))
            objectClassList.Add(StringResources.StringResources.GetString(3608))
            objectClassList.Add(StringResources.StringResources.GetString(3640))
            objectClassList.Add(StringResources.StringResources.GetString(3662))
            objectClassList.Add(StringResources.StringResources.GetString(3710))
            objectClassList.Add(StringResources.StringResources.GetString(3772))
            objectClassList.Add(StringResources.StringResources.GetString(3828))
            objectClassList.Add(StringResources.StringResources.GetString(3890))
            objectClassList.Add(StringResources.StringResources.GetString(3944))
            objectClassList.Add(StringResources.StringResources.GetString(3982))
            objectClassList.Add(StringResources.StringResources.GetString(4042))
            objectClassList.Add(StringResources.StringResources.GetString(4074))
            objectClassList.Add(StringResources.StringResources.GetString(4116))
            objectClassList.Add(StringResources.StringResources.GetString(4148))
            objectClassList.Add(StringResources.StringResources.GetString(4192))
            objectClassList.Add(StringResources.StringResources.GetString(4226))
            objectClassList.Add(StringResources.StringResources.GetString(4274))
            objectClassList.Add(StringResources.StringResources.GetString(4318))
            objectClassList.Add(StringResources.StringResources.GetString(4358))
            objectClassList.Add(StringResources.StringResources.GetString(4402))
            objectClassList.Add(StringResources.StringResources.GetString(4428))
            objectClassList.Add(StringResources.StringResources.GetString(4474))
            objectClassList.Add(StringResources.StringResources.GetString(4516))
            objectClassList.Add(StringResources.StringResources.GetString(4560))
            objectClassList.Add(StringResources.StringResources.GetString(4606))
            objectClassList.Add(StringResources.StringResources.GetString(4652))
            objectClassList.Add(StringResources.StringResources.GetString(4696))
            objectClassList.Add(StringResources.StringResources.GetString(4738))
            objectClassList.Add(StringResources.StringResources.GetString(4776))
            objectClassList.Add(StringResources.StringResources.GetString(4796))
            objectClassList.Add(StringResources.StringResources.GetString(4816))
            objectClassList.Add(StringResources.StringResources.GetString(4846))
            Return objectClassList
        End Function

        ''' <summary>
        ''' The name stays pinned until the native call that reads the address has returned.
        ''' </summary>
        Private _pinnedNames As New List(Of GCHandle)

        ''' <summary>
        ''' Pins the object so the garbage collector cannot move it, and returns its address as a
        ''' Long for the native call. The handle stays in _pinnedNames until OpenIFCModel frees it;
        ''' a handle never freed would keep the object pinned.
        ''' </summary>
        Private Function GetNamePointer(value As Object) As Long
            Dim handle As GCHandle = GCHandle.Alloc(value, GCHandleType.Pinned)
            Dim address As IntPtr = handle.AddrOfPinnedObject()
            Dim pointer As Long = address.ToInt64()
            _pinnedNames.Add(handle)
            Return pointer
        End Function

#End Region

#Region " IWithModuleConfiguration Implementations "

        ''' <summary>
        ''' Returns the live object, so callers change settings in place, and they must do so before
        ''' Prepare reads them.
        ''' </summary>
        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                Return _moduleConfiguration
            End Get
        End Property

#End Region

#Region " IWithProgressReporting Implementations "

        Public Event ProgressInfoChanged(info As String) Implements IWithProgressReporting.ProgressInfoChanged
        Public Event ProgressSectionCompleted() Implements IWithProgressReporting.ProgressSectionCompleted

        ''' <summary>
        ''' Returns a new one-step collection on each read.
        ''' </summary>
        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                Dim steps As New ProgressStepCollection
                steps.Add(New ProgressStep(StringResources.StringResources.GetString(4888)))

                Return steps
            End Get
        End Property

        Public Event ProgressSectionStarted(totalSteps As Integer, currentStep As Integer) Implements IWithProgressReporting.ProgressSectionStarted
        Public Event TaskStepsCompleted(increment As Integer) Implements IWithProgressReporting.TaskStepsCompleted

        ''' <summary>
        ''' These four handlers re-raise the current reporter's events unchanged, so listeners on
        ''' this module see the importer's progress.
        ''' </summary>
        Private Sub OnReporterProgressInfoChanged(info As String) Handles _cubifierReporter.ProgressInfoChanged
            RaiseEvent ProgressInfoChanged(info)
        End Sub

        Private Sub OnReporterProgressSectionCompleted() Handles _cubifierReporter.ProgressSectionCompleted
            RaiseEvent ProgressSectionCompleted()
        End Sub

        Private Sub OnReporterProgressSectionStarted(totalSteps As Integer, currentStep As Integer) Handles _cubifierReporter.ProgressSectionStarted
            RaiseEvent ProgressSectionStarted(totalSteps, currentStep)
        End Sub

        Private Sub OnReporterTaskStepsCompleted(increment As Integer) Handles _cubifierReporter.TaskStepsCompleted
            RaiseEvent TaskStepsCompleted(increment)
        End Sub

#End Region

    End Class
End Namespace
