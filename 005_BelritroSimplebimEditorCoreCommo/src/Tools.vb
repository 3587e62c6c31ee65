' Provides shared helpers in three groups: MD5 hex digests of files and streams, lookup of
' template modules by GUID or by name, and module configurations read from and written to ini
' files and settings nodes. Most of the code marks rows and columns of a model view for IFC export
' by adding or removing two classifications: the export classification and the export-geometry
' classification. The public SetExport entry points build an include/exclude engine and fetch both
' classifications. They suspend model-view events unless a caller already did, send each table
' through SetExportTable or a storey-specific pass, then update group properties. They resume
' events only if they suspended them themselves. A final helper infers the IFC version from model
' metadata.
Imports System.Security.Cryptography
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Settings
Imports System.IO
Imports System.Text

Public Class Tools

    ''' <summary>
    ''' The private constructor stops instantiation, because every member of the class is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The settings sub folder of the module .ini files, and the settings node of a configuration.</summary>
    Private Const Name As String = "Modules"
    ''' <summary>
    ''' Name of the child settings node that holds a configuration. WriteConfigurationToSettings and
    ''' GetConfigurationFromSettings must use the same key to round-trip.
    ''' </summary>
    Private Const KeyConfiguration As String = "Configuration"

    ''' <summary>
    ''' Returns the lowercase hex MD5 of a file, or String.Empty when the file does not exist or
    ''' hashing fails. Failures are reported through Application.ReportError and are not rethrown.
    ''' With useTempFile set, the file is first copied to a temp file and the copy is hashed by a
    ''' recursive call with useTempFile False. The temp file is then deleted.
    ''' </summary>
    Public Shared Function GetMD5(filePath As String, useTempFile As Boolean) As String
        Dim tempFileName As String = Nothing
        If Not IO.File.Exists(filePath) Then
            Return String.Empty
        End If
        If useTempFile Then
            Try
                tempFileName = Cube.GetTempFile(Nothing)
                IO.File.Copy(filePath, tempFileName)
                ' The inner call catches its own errors and returns String.Empty instead of
                ' throwing, so the Delete below still runs after a hash failure.
                Dim md5 As String = GetMD5(tempFileName, False)
                IO.File.Delete(tempFileName)
                Return md5
            Catch ex As Exception
                Application.ReportError($"Fehler bei der Berechnung des MD5-Hash für die Datei '{filePath}'!", ex)
                ' Cleanup of the temp file after a failed copy or hash. A failed delete is
                ' swallowed so that only the first error is reported.
                Try
                    If Not String.IsNullOrEmpty(tempFileName) Then
                        IO.File.Delete(tempFileName)
                    End If
                Catch ex2 As Exception
                End Try
                Return String.Empty
            End Try
        Else
            Try
                If Not IO.File.Exists(filePath) Then
                    Return String.Empty
                End If
                ' FileShare.Read lets other readers keep the file open while it is hashed. The
                ' stream is read through an 8192-byte buffer.
                Dim fileStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
                Dim md5 As String = GetMD5(fileStream)
                fileStream.Close()
                Return md5
            Catch ex3 As Exception
                Application.ReportError($"Fehler bei der Berechnung des MD5-Hash für die Datei '{filePath}'!", ex3)
                Return String.Empty
            End Try
        End If
    End Function

    ''' <summary>
    ''' Hashes the whole stream and formats the 16-byte digest as 32 lowercase hex characters. The
    ''' stream must be seekable. A non-seekable stream makes Seek throw, and the catch turns that
    ''' into String.Empty. The stream is neither closed nor rewound afterwards, so the caller keeps
    ''' ownership and finds the position at the end.
    ''' </summary>
    Public Shared Function GetMD5(stream As Stream) As String
        Try
            Dim md5 As New MD5CryptoServiceProvider()
            ' Rewinding makes the digest cover all content, whatever position the caller left the
            ' stream at.
            stream.Seek(0, SeekOrigin.Begin)
            md5.ComputeHash(stream)
            Dim hash() As Byte = md5.Hash
            Dim sBuilder As New StringBuilder()
            For i As Integer = 0 To hash.Length - 1
                Dim b As Byte = hash(i)
                ' The "x2" format always gives two lowercase digits with a leading zero. For
                ' example, byte 5 becomes "05" and byte 171 becomes "ab".
                sBuilder.Append($"{b:x2}")
            Next i
            Return sBuilder.ToString()
        Catch ex As Exception
            Application.ReportError("Fehler bei der Berechnung des MD5-Hash aus einem Stream!", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that searches the module loader held by Broker.
    ''' </summary>
    Public Shared Function TryGetToolByNameOrGuid(nameOrGuid As String, ByRef tool As ITemplateModule) As Boolean
        Return TryGetToolByNameOrGuid(nameOrGuid, Broker.ModuleLoader, tool)
    End Function

    ''' <summary>
    ''' Resolves a template module in one of two ways. A string that parses as a GUID is looked up
    ''' directly and never falls back to a name search. Any other string is compared, trimmed and
    ''' case-insensitively, against each template's Name and then its OldNames, in collection order.
    ''' The tool argument is assigned only on success, so on False it keeps whatever the caller
    ''' passed in.
    ''' </summary>
    Public Shared Function TryGetToolByNameOrGuid(nameOrGuid As String, loader As ModuleLoader, ByRef tool As ITemplateModule) As Boolean
        Dim templateByName As ITemplateModule = Nothing
        Dim templateGuid As Guid
        If Application.TryGetGuid(nameOrGuid, templateGuid) Then
            If loader.TemplateExists(templateGuid) Then
                templateByName = loader.GetTemplate(templateGuid)
            End If
        Else
            ' Normalizes the search text once, so that for example "  MyTool " is compared as
            ' "mytool".
            Dim nameOrGuidToLower As String = nameOrGuid.ToLower().Trim()
            ' Suche zunächst mit exaktem Namen, alternativ durch Vergleich mit den oldnames
            For Each templateInfo As ModuleInfo In loader.TemplateInfoCollection(False)
                Dim template As ITemplateModule = loader.GetTemplate(templateInfo.Guid)
                If template.Name.ToLower().Trim() = nameOrGuidToLower Then
                    templateByName = template
                    Exit For
                End If
                Dim template2 As ITemplateModule2 = TryCast(template, ITemplateModule2)
                If template2 IsNot Nothing Then
                    Dim oldnames As IList(Of String) = template2.OldNames
                    If oldnames IsNot Nothing Then
                        For Each oldname As String In oldnames
                            If oldname.ToLower().Trim() = nameOrGuidToLower Then
                                templateByName = template
                                ' This Exit For leaves only the old-names loop. The check below
                                ' then leaves the template loop as well.
                                Exit For
                            End If
                        Next
                        If templateByName IsNot Nothing Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        ' The result stays Nothing for an unknown GUID, an unparsed name with no match, or a
        ' template without OldNames that does not match by name.
        If templateByName Is Nothing Then
            Return False
        End If
        tool = templateByName
        Return True
    End Function

    ''' <summary>
    ''' Derives the grid and objects-without-geometry flags from the included IFC export options in
    ''' Settings, then runs the full-model pass.
    ''' </summary>
    Public Shared Sub SetExportRows(modelView As DataModelView.ModelView)
        Dim writeGrids As Boolean = False
        Dim writeObjectsWithoutGeometry As Boolean = False
        If Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcBuildingGrids) Then
            writeGrids = True
        End If
        If Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcAllObjectsIncludingObjectsWithoutGeometry) Then
            writeObjectsWithoutGeometry = True
        End If
        SetExportRows(modelView, writeGrids, writeObjectsWithoutGeometry)
    End Sub

    ''' <summary>
    ''' Full-model pass. Every in-scope table goes through SetExportTable with all of its in-scope
    ''' rows and no required row classification. Group properties are then recomputed with the same
    ''' engine, so group-property inclusion follows the same include/exclude state.
    ''' </summary>
    Public Shared Sub SetExportRows(modelView As DataModelView.ModelView, writeGrids As Boolean, writeObjectsWithoutGeometry As Boolean)
        ' Inheritance-hierarchy key of spatial structure elements. Tables classified with it get
        ' the additional export-geometry decision in SetExportTable, except the IfcSpace table.
        Dim spatialStructureElementClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC2x3.EntityNames.ENTITY_IFCSPATIALSTRUCTUREELEMENT)
        Dim spaceTable As TableView = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSpace)
        Dim typeClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelView.Model)
        Dim familyClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT_GEOMETRY, modelView.Model)
        Dim includeExcludeEngine As IncludeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)
        Dim isSuspendedEvents As Boolean
        ' Records whether events were already suspended. A caller's own suspension is then left in
        ' place, and only a suspension started here is resumed at the end.
        If Not modelView.IsSuspendedEvents Then           ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            isSuspendedEvents = False
            modelView.SuspendEvents(False)
        Else
            isSuspendedEvents = True
        End If
        ' Alle in Frage kommenden Tabellen abarbeiten
        For Each tableView As TableView In modelView.InScopeTables
            SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, tableView, Nothing, Nothing)
        Next
        SetIncludedGroupProperties(modelView, includeExcludeEngine)
        If Not isSuspendedEvents Then                         ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            modelView.ResumeEvents(False)
        End If
    End Sub

    ''' <summary>
    ''' Exports only the rows carrying the given classification. First the export classification is
    ''' removed from every table. Then each table with reference geometry is processed by
    ''' SetExportForObjectClass, which creates its own engine and handles suspension per table. The
    ''' spatial containers are then re-marked without the classification filter, so that project,
    ''' site, building and storey rows stay marked even though their tables may have been skipped.
    ''' The function always returns True.
    ''' </summary>
    Public Shared Function SetExportForClassification(modelView As DataModelView.ModelView, classification As ClassificationBase) As Boolean
        RemoveAllExportTables(modelView)
        For Each tableView As TableView In modelView.InScopeTables
            ' Skipped tables end up with no export marks, because RemoveAllExportTables has just
            ' cleared them.
            If Not tableView.ModelTable.HasReferenceGeometry Then
                Continue For
            End If
            SetExportForObjectClass(modelView, tableView, classification)
        Next
        SetExportForSpatialContainers(modelView, Nothing)
        SetIncludedGroupProperties(modelView, Nothing)
        Return True
    End Function

    ''' <summary>
    ''' Exports only the rows whose cell in the given column equals the value. A Nothing value
    ''' selects rows whose in-scope value is empty. All export marks are cleared first. Tables that
    ''' lack the column or have no matching rows stay cleared. Spatial containers and group
    ''' properties are then re-marked as in SetExportForClassification. The function always returns
    ''' True.
    ''' </summary>
    Public Shared Function SetExportForPropertyValue(modelView As DataModelView.ModelView, columnIdentity As IdentityBase, value As CellValueBase) As Boolean
        Dim includeExcludeEngine As IncludeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)
        Dim typeClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelView.Model)
        Dim familyClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT_GEOMETRY, modelView.Model)
        Dim spatialStructureElementClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC2x3.EntityNames.ENTITY_IFCSPATIALSTRUCTUREELEMENT)
        Dim spaceTable As TableView = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSpace)
        RemoveAllExportTables(modelView)
        For Each tableView As TableView In modelView.InScopeTables
            If Not tableView.ModelTable.HasReferenceGeometry Then
                Continue For
            End If
            SetExportForTableCellValue(tableView, columnIdentity, value, includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification)
        Next
        SetExportForSpatialContainers(modelView, Nothing)
        SetIncludedGroupProperties(modelView, Nothing)
        Return True
    End Function

    ''' <summary>
    ''' Returns False without changing anything when the engine excludes the table. Otherwise it
    ''' runs SetExportTable on this one table with a row filter. A non-Nothing
    ''' requiredRowClassification means rows lacking it lose the export mark. A Nothing value means
    ''' every row is judged by the engine alone.
    ''' </summary>
    Public Shared Function SetExportForObjectClass(modelView As DataModelView.ModelView, tableView As TableView, requiredRowClassification As ClassificationBase) As Boolean
        Dim includeExcludeEngine As IncludeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)
        If Not includeExcludeEngine.IsTableViewIncluded(tableView) Then
            Return False
        End If
        Dim spaceTable As TableView = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSpace)
        Dim gridTable As TableView = modelView.InScopeTables(Libraries.IFC4.Tables.IfcGrid)
        Dim spatialStructureElementClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC2x3.EntityNames.ENTITY_IFCSPATIALSTRUCTUREELEMENT)
        Dim writeGrids As Boolean = False
        If Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcBuildingGrids) Then
            writeGrids = True
        End If
        Dim writeObjectsWithoutGeometry As Boolean = Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcAllObjectsIncludingObjectsWithoutGeometry)
        Dim typeClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelView.Model)
        Dim familyClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT_GEOMETRY, modelView.Model)
        Dim isSuspendedEvents As Boolean
        If Not modelView.IsSuspendedEvents Then           ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            isSuspendedEvents = False
            modelView.SuspendEvents(False)
        Else
            isSuspendedEvents = True
        End If
        ' For the grid table, the export classification is added or removed per the grid option
        ' before SetExportTable runs. SetExportTable then still processes the grid table row by
        ' row, so its per-row decisions are applied after this step.
        If writeGrids Then
            If gridTable IsNot Nothing AndAlso tableView = gridTable Then
                tableView.RowClassifications.Add(typeClassification)
            End If
        Else
            If gridTable IsNot Nothing AndAlso tableView = gridTable Then
                tableView.RowClassifications.Remove(typeClassification)
            End If
        End If
        SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, tableView, Nothing, requiredRowClassification)
        If Not isSuspendedEvents Then                     ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            modelView.ResumeEvents(False)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Re-marks the project, site, building and building storey tables with all their in-scope rows
    ''' and no row filter. It does not suspend events itself. A Nothing engine is replaced by a new
    ''' one. SetExportTable reads the rows and identities of the table it is given, so each of the
    ''' four lookups is expected to find its table in scope.
    ''' </summary>
    Public Shared Sub SetExportForSpatialContainers(modelView As DataModelView.ModelView, includeExcludeEngine As IncludeExcludeEngine)
        Dim projectTable As TableView
        Dim siteTable As TableView
        Dim buildingTable As TableView
        Dim buildingStoreyTable As TableView
        projectTable = modelView.InScopeTables(Libraries.IFC4.Tables.IfcProject)
        siteTable = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSite)
        buildingTable = modelView.InScopeTables(Libraries.IFC4.Tables.IfcBuilding)
        buildingStoreyTable = modelView.InScopeTables(Libraries.IFC4.Tables.IfcBuildingStorey)
        Dim spaceTable As TableView = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSpace)
        Dim spatialStructureElementClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC2x3.EntityNames.ENTITY_IFCSPATIALSTRUCTUREELEMENT)
        If includeExcludeEngine Is Nothing Then
            includeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)
        End If
        Dim typeClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelView.Model)
        Dim familyClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT_GEOMETRY, modelView.Model)
        SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, projectTable, Nothing, Nothing)
        SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, siteTable, Nothing, Nothing)
        SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, buildingTable, Nothing, Nothing)
        SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, typeClassification, familyClassification, buildingStoreyTable, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Decides the export marks of one table. For distribution port tables, columns follow column
    ''' inclusion. Rows with 3D reference geometry must also carry requiredRowClassification when
    ''' one is given, rows without 3D geometry skip that filter, and all must pass
    ''' IsDistributionPortRowViewIncluded. For other included tables, rows must pass the filter and
    ''' IsRowViewFilteredInAndIncluded. For an excluded table, all column marks and the row export
    ''' marks are removed. The export-geometry mark is changed only for rows that receive the export
    ''' mark.
    ''' </summary>
    Private Shared Sub SetExportTable(includeExcludeEngine As IncludeExcludeEngine, spatialStructureElementClassificationKey As String, spaceTable As TableView, exportClassification As ClassificationBase, exportGeometryClassification As ClassificationBase, tableView As TableView, rows As RowViewCollection, requiredRowClassification As ClassificationBase)
        If rows Is Nothing Then
            ' With a Nothing rows argument, all in-scope rows are processed. A passed subset, as
            ' from SetExportForTableCellValue, leaves the marks of the other rows unchanged, while
            ' all columns of the table are still reclassified.
            rows = New RowViewCollection(tableView.InScopeRows)
        End If
        If tableView.Identities.Contains(includeExcludeEngine.DistributionPortIdentity) Then
            Dim includeProperties As Boolean
            For Each columnView As ColumnView In tableView.InScopeColumns
                If includeExcludeEngine.IsColumnViewIncluded(columnView) Then
                    tableView.ColumnClassifications.Add(exportClassification, columnView)
                Else
                    tableView.ColumnClassifications.Remove(exportClassification, columnView)
                End If
            Next
            For Each rowView As RowView In rows
                ' Example: a port row with 3D geometry lacking the required classification gets
                ' includeProperties False and loses the export mark even if the engine includes
                ' it. A port row without 3D geometry is judged by the engine only.
                If rowView.ModelRow.HasReferenceGeometry3D Then
                    If requiredRowClassification Is Nothing Then     ' Für das IFC-Export-Fenster vorhanden
                        includeProperties = True
                    Else
                        includeProperties = tableView.RowClassifications.HasClassification(requiredRowClassification, rowView)
                    End If
                Else
                    includeProperties = True
                End If
                If includeProperties AndAlso includeExcludeEngine.IsDistributionPortRowViewIncluded(rowView) Then
                    tableView.RowClassifications.Add(exportClassification, rowView)
                Else
                    tableView.RowClassifications.Remove(exportClassification, rowView)
                End If
            Next
        Else
            If includeExcludeEngine.IsTableViewIncluded(tableView) Then
                For Each columnView As ColumnView In tableView.InScopeColumns
                    If includeExcludeEngine.IsColumnViewIncluded(columnView) Then
                        tableView.ColumnClassifications.Add(exportClassification, columnView)
                    Else
                        tableView.ColumnClassifications.Remove(exportClassification, columnView)
                    End If
                Next
                For Each rowView As RowView In rows
                    Dim includeProperties As Boolean
                    If requiredRowClassification Is Nothing Then     ' Für das IFC-Export-Fenster vorhanden
                        includeProperties = True
                    Else
                        includeProperties = tableView.RowClassifications.HasClassification(requiredRowClassification, rowView)
                    End If
                    If includeProperties AndAlso includeExcludeEngine.IsRowViewFilteredInAndIncluded(rowView) Then
                        tableView.RowClassifications.Add(exportClassification, rowView)
                        ' Example: an included building storey row that the engine also includes
                        ' as an element receives both marks. Rows of the IfcSpace table never get
                        ' their export-geometry mark changed here.
                        If tableView.Classifications.Contains(spatialStructureElementClassificationKey) AndAlso Not (tableView = spaceTable) Then
                            If includeExcludeEngine.IsRowViewIncludedAsElement(rowView) Then
                                tableView.RowClassifications.Add(exportGeometryClassification, rowView)
                            Else
                                tableView.RowClassifications.Remove(exportGeometryClassification, rowView)
                            End If
                        End If
                    Else
                        tableView.RowClassifications.Remove(exportClassification, rowView)
                    End If
                Next
            Else
                For Each columnView As ColumnView In tableView.InScopeColumns
                    tableView.ColumnClassifications.Remove(exportClassification, columnView)
                Next
                ' The single-argument Remove is the same form RemoveAllExportTables uses to clear
                ' a table's row marks.
                tableView.RowClassifications.Remove(exportClassification)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears only the export classification from the rows and columns of every in-scope table.
    ''' Export-geometry marks are left as they are. Events are suspended around the loop unless they
    ''' already were.
    ''' </summary>
    Public Shared Sub RemoveAllExportTables(modelview As DataModelView.ModelView)
        Dim classification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelview.Model)
        Dim wasSuspendedEvents As Boolean = modelview.IsSuspendedEvents
        If Not wasSuspendedEvents Then
            modelview.SuspendEvents(False)
        End If
        For Each tableView As TableView In modelview.InScopeTables
            tableView.RowClassifications.Remove(classification)
            For Each columnView As ColumnView In tableView.InScopeColumns
                tableView.ColumnClassifications.Remove(classification, columnView)
            Next
        Next
        If Not wasSuspendedEvents Then
            modelview.ResumeEvents(False)
        End If
    End Sub

    ''' <summary>
    ''' Derives the two option flags from Settings and runs the storey pass for the given building
    ''' storey row.
    ''' </summary>
    Public Shared Function SetExportRowsForBuildingStorey(modelView As DataModelView.ModelView, buildingStoreyRowView As RowView) As Boolean
        Dim writeGrids As Boolean = False
        Dim writeObjectsWithoutGeometry As Boolean = False
        If Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcBuildingGrids) Then
            writeGrids = True
        End If
        If Settings.IncludedIfcExportOptions.Contains(Settings.ExportIfcAllObjectsIncludingObjectsWithoutGeometry) Then
            writeObjectsWithoutGeometry = True
        End If
        Return SetExportRowsForBuildingStorey(modelView, writeGrids, writeObjectsWithoutGeometry, buildingStoreyRowView)
    End Function

    ''' <summary>
    ''' Exports just one building storey and what it contains. The storey row and the rows reached
    ''' recursively through the decomposition and aggregation references are collected. Then the
    ''' export classification is cleared from every table, the collected in-scope rows are marked,
    ''' all column marks are cleared, and columns are re-marked only for tables that own collected
    ''' rows. The function returns False, with nothing changed, when the storey is excluded or has
    ''' no decomposed rows.
    ''' </summary>
    Public Shared Function SetExportRowsForBuildingStorey(modelView As DataModelView.ModelView, writeGrids As Boolean, writeObjectsWithoutGeometry As Boolean, buildingStoreyRowView As RowView) As Boolean
        Dim isSuspendedEvents As Boolean
        Dim containsRows As RowCollection = Nothing
        Dim containedByRows As RowCollection = Nothing

        Dim spaceTag As TableView
        Dim gridTag As TableView
        Dim includeExcludeEngine As IncludeExcludeEngine = Nothing
        Dim buildingStoreyRowCollection As RowCollection = New RowCollection()


        gridTag = modelView.InScopeTables(Libraries.IFC4.Tables.IfcGrid)
        Dim spatialStructureElementClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC2x3.EntityNames.ENTITY_IFCSPATIALSTRUCTUREELEMENT)
        spaceTag = modelView.InScopeTables(Libraries.IFC4.Tables.IfcSpace)
        includeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)

        Dim typeClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT, modelView.Model)
        Dim familyClassification As ClassificationBase = DC.Classifications.GetClassification(DC.Classifications.KEY_SIMPLEBIM_EXPORT_GEOMETRY, modelView.Model)

        If Not modelView.IsSuspendedEvents Then           ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            isSuspendedEvents = False
            modelView.SuspendEvents(False)
        Else
            isSuspendedEvents = True
        End If

        If includeExcludeEngine.IsRowViewIncluded(buildingStoreyRowView) Then   ' Nur Auswerten wenn die RowView eingeschlossen ist und somit die Berechnung nur eine Ebene betrifft
            buildingStoreyRowCollection.Add(buildingStoreyRowView.ModelRow)
            If buildingStoreyRowView.ModelRow.Helper.TryGetReferencedRows(Libraries.IFC2x3.AttributeKeys.RelatingObject_of_IfcRelDecomposes, containsRows) Then     ' Angepasst, DC und Ifc unterscheiden sich in dem Punkt
                For Each row As Row In containsRows
                    GetContainsRows(row, buildingStoreyRowCollection)   ' Rekursiver Aufruf
                Next
            End If
        End If

        ' An excluded storey leaves containsRows as Nothing, so both cases end here. Events are
        ' resumed before returning if this method suspended them.
        If containsRows Is Nothing OrElse containsRows.Count <= 0 Then
            If Not isSuspendedEvents Then
                modelView.ResumeEvents(False)
            End If
            Return False
        End If

        ' The aggregation search starts again from the storey row and adds to the same collection,
        ' so rows reached both ways are passed to Add more than once.
        If buildingStoreyRowView.ModelRow.Helper.TryGetReferencedRows(Libraries.IFC4.AttributeKeys.RelatingObject_of_IfcRelAggregates, containedByRows) Then
            For Each row As Row In containedByRows
                GetContainedByRows(row, buildingStoreyRowCollection)   ' Rekursiver Aufruf
            Next
        End If

        ' Clearing everything first makes rows outside the storey lose their export mark. Only the
        ' collected rows are marked again below.
        For Each tableView As TableView In modelView.InScopeTables
            tableView.RowClassifications.Remove(typeClassification)
        Next

        For Each row As Row In buildingStoreyRowCollection   ' Nicht die ModelView iterieren, sondern buildingStoreyRowCollection, in welchem die enthaltenen Rows mit Rekursion aufgesammelt wurden! 
            Dim rowView As RowView = Nothing
            ' Collected rows that are not in the view's scope get no marks.
            If Not modelView.TryGetInScopeRow(row.Reference, rowView) Then
                Continue For
            End If
            ' Each grid row sets or clears the grid table's classification according to the
            ' option, then skips the per-row inclusion checks below.
            If writeGrids Then
                If gridTag IsNot Nothing AndAlso rowView.Table = gridTag Then
                    rowView.Table.RowClassifications.Add(typeClassification)
                    Continue For
                End If
            Else
                If gridTag IsNot Nothing AndAlso rowView.Table = gridTag Then
                    rowView.Table.RowClassifications.Remove(typeClassification)
                    Continue For
                End If
            End If

            ' Applies the same rule as the non-port branch of SetExportTable, but with no
            ' distribution-port branch and no required row classification.
            If includeExcludeEngine.IsRowViewFilteredInAndIncluded(rowView) Then
                rowView.Table.RowClassifications.Add(typeClassification, rowView)
                If rowView.Table.Classifications.Contains(spatialStructureElementClassificationKey) AndAlso Not (rowView.Table = spaceTag) Then
                    If includeExcludeEngine.IsRowViewIncludedAsElement(rowView) Then
                        rowView.Table.RowClassifications.Add(familyClassification, rowView)
                    Else
                        rowView.Table.RowClassifications.Remove(familyClassification, rowView)
                    End If
                End If
            Else
                rowView.Table.RowClassifications.Remove(typeClassification, rowView)
            End If
        Next

        For Each tableView As TableView In modelView.InScopeTables
            For Each columnView As ColumnView In tableView.InScopeColumns
                tableView.ColumnClassifications.Remove(typeClassification, columnView)
            Next
        Next

        ' Tables owning none of the collected rows keep the column marks that were cleared above,
        ' that is, none.
        Dim applicableTables As TableCollection = buildingStoreyRowCollection.GetApplicableTables()
        If applicableTables IsNot Nothing AndAlso applicableTables.Count > 0 Then    ' Vorher wurden alle TableViews geleert und danach nur für die benötigten Tabellen die Klassifikationen gesetzt
            For Each table As Table In applicableTables
                Dim tableView As TableView = modelView.InScopeTables(table.Key)
                If tableView Is Nothing Then
                    Continue For
                End If
                For Each columnView As ColumnView In tableView.InScopeColumns
                    If includeExcludeEngine.IsColumnViewIncluded(columnView) Then
                        tableView.ColumnClassifications.Add(typeClassification, columnView)
                    Else
                        tableView.ColumnClassifications.Remove(typeClassification, columnView)
                    End If
                Next
            Next
        End If
        SetIncludedGroupProperties(modelView, includeExcludeEngine)
        If Not isSuspendedEvents Then                 ' Hier auskommentieren um modelview.ResumeEvents()/modelview.SuspendEvents() aufzurufen
            modelView.ResumeEvents(False)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Recomputes which properties of each filtered-in group under the group category root are
    ''' included. A group with no filtered-in rows gets all its properties included. Otherwise the
    ''' table of the group's first filtered-in row is used for every property. A property is
    ''' included when it has no matching column, when its column is included, or when its column
    ''' carries the express-mandatory classification.
    ''' </summary>
    Public Shared Sub SetIncludedGroupProperties(modelView As DataModelView.ModelView, includeExcludeEngine As IncludeExcludeEngine)
        Dim mandatoryClassification As ClassificationBase = DC.Classifications.GetExpressMandatoryClassification(modelView.Cube)
        Dim columnViewInScope As ColumnView = Nothing
        ' Per-table cache from identity key to column view. A stored Nothing records that no
        ' matching column exists, so the engine is not asked again for the same identity in the
        ' same table.
        Dim scopeColumViewDictionary As Dictionary(Of TableKey, Dictionary(Of IdentityKey, ColumnView))
        If includeExcludeEngine Is Nothing Then
            includeExcludeEngine = IncludeExcludeEngine.CreateEngine(modelView)
        End If
        scopeColumViewDictionary = New Dictionary(Of TableKey, Dictionary(Of IdentityKey, ColumnView))()
        For Each includedRowGroup As RowViewGroup In modelView.FilteredInGroups.GetGroupsByClassification(modelView.Cube.Classifications(DC.Classifications.KEY_GROUP_CATEGORY_ROOT), True)
            ' Example: a group whose rows are all filtered out has IncludeAllProperties called and
            ' is not examined further.
            If includedRowGroup.FilteredInRows.Count <= 0 Then
                includedRowGroup.IncludeAllProperties()
                Continue For
            End If
            Dim tableView As TableView = includedRowGroup.FilteredInRows.First.Table
            Dim scopeDictionary As Dictionary(Of IdentityKey, ColumnView) = Nothing
            If Not scopeColumViewDictionary.TryGetValue(tableView.Key, scopeDictionary) Then
                ' The inner dictionary is sized to the table's column count, which bounds how many
                ' distinct identities can map to columns.
                scopeDictionary = New Dictionary(Of IdentityKey, ColumnView)(tableView.InScopeColumns.Count)
                scopeColumViewDictionary.Add(tableView.Key, scopeDictionary)
            End If
            ' Every property is excluded first, so only properties that pass one of the three
            ' checks below end up included.
            includedRowGroup.ExcludeAllProperties()
            For Each groupProperty As RowGroupProperty In includedRowGroup.ModelGroup.GroupProperties
                columnViewInScope = Nothing
                If Not scopeDictionary.TryGetValue(groupProperty.Definition.Identity.Key, columnViewInScope) Then
                    If Not includeExcludeEngine.TryGetColumnViewForGroupProperty(groupProperty.Definition, tableView, columnViewInScope) Then
                        scopeDictionary.Add(groupProperty.Definition.Identity.Key, Nothing)
                    Else
                        scopeDictionary.Add(groupProperty.Definition.Identity.Key, columnViewInScope)
                    End If
                End If
                ' A property without a matching in-scope column is always kept.
                If columnViewInScope Is Nothing Then
                    includedRowGroup.IncludeProperty(groupProperty)
                    Continue For
                End If
                If includeExcludeEngine.IsColumnViewIncluded(columnViewInScope) Then
                    includedRowGroup.IncludeProperty(groupProperty)
                    Continue For
                End If
                If columnViewInScope.Classifications.Contains(mandatoryClassification) Then
                    includedRowGroup.IncludeProperty(groupProperty)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds the row, then follows its table's decomposition column to the referenced rows. Those
    ''' rows are merged into the collection and each is followed recursively. Recursion stops at
    ''' rows whose table lacks that column or that reference no rows. The collection is shared
    ''' across all calls and is filled in place.
    ''' </summary>
    Private Shared Sub GetContainsRows(row As Row, ByRef rows As RowCollection)
        Dim openingsRows As RowCollection = Nothing
        Dim containedByColumn As ColumnBase = row.Table.Columns(Libraries.IFC2x3.AttributeKeys.RelatingObject_of_IfcRelDecomposes)   ' Umgekehrt der Enthaltenenbeziehung (Verortungsbeziehung) Prüfung
        rows.Add(row)
        If (containedByColumn IsNot Nothing) AndAlso row.Helper.TryGetReferencedRows(containedByColumn.Key, openingsRows) Then
            rows.Merge(openingsRows)
            For Each openingRow As Row In openingsRows    ' Rekursiver Aufruf
                GetContainsRows(openingRow, rows)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same recursion as GetContainsRows, but it follows the aggregation column of each row's
    ''' table.
    ''' </summary>
    Private Shared Sub GetContainedByRows(row As Row, ByRef rows As RowCollection)
        Dim openingsRows As RowCollection = Nothing
        Dim containsByColumn As ColumnBase = row.Table.Columns(Libraries.IFC4.AttributeKeys.RelatingObject_of_IfcRelAggregates)
        rows.Add(row)
        If (containsByColumn IsNot Nothing) AndAlso (row.Helper.TryGetReferencedRows(containsByColumn.Key, openingsRows)) Then
            rows.Merge(openingsRows)
            For Each openingRow As Row In openingsRows    ' Rekursiver Aufruf
                GetContainedByRows(openingRow, rows)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any fill element of any opening of the row is in scope and included
    ''' by the engine. The path goes from the element to its openings through a jump identity over
    ''' the voids relation, then from each opening to its fills through a jump column over the fills
    ''' relation. The result is False when no opening, no fill, or no included fill is found.
    ''' </summary>
    Private Shared Function HasIncludedFills(modelView As DataModelView.ModelView, includeExcludeEngine As IncludeExcludeEngine, rowView As RowView) As Boolean

        Dim openingsRows As RowCollection = Nothing
        Dim fillsRows As RowCollection = Nothing
        Dim openingElementRowView As RowView = Nothing
        Dim column_HasFillings_of_OpeningElement_Jump As ColumnBase
        Dim identityKey_HasOpenings_of_Element_Jump As String = Nothing

        ' The fills column is looked up once on the opening element model table and reused for
        ' every opening row.
        column_HasFillings_of_OpeningElement_Jump = modelView.Model.Tables(Libraries.IFC4.Tables.IfcOpeningElement).Columns(Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Libraries.IFC4.Tables.IfcRelFillsElement, Libraries.IFC4.AttributeKeys.FillsVoids_of_IfcElement))
        identityKey_HasOpenings_of_Element_Jump = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Libraries.IFC4.Tables.IfcRelVoidsElement, Libraries.IFC4.AttributeKeys.RelatedOpeningElement_of_IfcRelVoidsElement)

        If TryGetOpenings(rowView.ModelRow, identityKey_HasOpenings_of_Element_Jump, openingsRows) Then
            For Each openingRow As Row In openingsRows
                If TryGetFills(openingRow, column_HasFillings_of_OpeningElement_Jump, fillsRows) Then
                    For Each fillRow As Row In fillsRows
                        openingElementRowView = Nothing
                        ' Despite its name, openingElementRowView holds the row view of the fill
                        ' element being tested.
                        If rowView.Table.ModelView.TryGetInScopeRow(fillRow.Reference, openingElementRowView) AndAlso includeExcludeEngine.IsRowViewIncluded(openingElementRowView) Then
                            Return True
                        End If
                    Next
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True, and assigns fills, only when the lookup succeeds and yields at least one row.
    ''' Otherwise fills keeps the caller's value.
    ''' </summary>
    Private Shared Function TryGetFills(row As Row, column_HasFillings_of_OpeningElement_Jump As ColumnBase, ByRef fills As RowCollection) As Boolean
        ' aus Öffnungselement heraus über inverse Beziehung hasFillings Füllelemente finden
        Dim fillsRows As RowCollection = Nothing
        If row.Helper.TryGetReferencedRows(column_HasFillings_of_OpeningElement_Jump.Key, fillsRows) Then ' JA, das Öffnungselement hat Füllungen
            If fillsRows.Count > 0 Then
                fills = fillsRows
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Passes the lookup result through without an empty check. A success with an empty collection
    ''' just makes the caller's loop do nothing.
    ''' </summary>
    Private Shared Function TryGetOpenings(row As Row, identityKey_HasOpenings_of_Element_Jump As String, ByRef openings As RowCollection) As Boolean
        Return row.Helper.TryGetReferencedRows(identityKey_HasOpenings_of_Element_Jump, openings)
    End Function

    ''' <summary>
    ''' Restricts SetExportTable to the rows of one table whose value in the given column matches.
    ''' The column's index supplies either the rows with an empty in-scope value, when value is
    ''' Nothing, or the rows for that value. A table without the column, or without matching rows,
    ''' is not touched. No required row classification is applied.
    ''' </summary>
    Private Shared Sub SetExportForTableCellValue(tableView As TableView, columnIdentity As IdentityBase, value As CellValueBase, includeExcludeEngine As IncludeExcludeEngine, spatialStructureElementClassificationKey As String, spaceTable As TableView, exportClassification As ClassificationBase, exportGeometryClassification As ClassificationBase)
        Dim columnView As ColumnView = Nothing
        Dim index As ColumnViewIndexBase
        If tableView.InScopeColumns.TryGetColumn(columnIdentity, columnView) Then
            index = columnView.GetIndex(False)
            If value Is Nothing Then
                If index.HasEmptyInScopeValue Then
                    SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, exportClassification, exportGeometryClassification, tableView, index.GetEmptyValueInScopeRows, Nothing)
                End If
            Else
                Dim rows As RowViewCollection = index.GetInScopeRowsForCellValue(value)
                If rows IsNot Nothing AndAlso rows.Count <> 0 Then
                    SetExportTable(includeExcludeEngine, spatialStructureElementClassificationKey, spaceTable, exportClassification, exportGeometryClassification, tableView, rows, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the module's ini path from the "Modules" settings sub folder returned by
    ''' Broker.ApplicationSettingsSubPath and the module GUID, giving a form like
    ''' "&lt;folder&gt;\&lt;guid&gt;.ini". The GUID uses its default hyphenated lowercase text form.
    ''' </summary>
    Public Shared Function GetIniFileName([module] As IModule) As String
        Dim iniFileName As String = Broker.ApplicationSettingsSubPath(Name, True)
        iniFileName = $"{iniFileName}\{[module].Guid}.ini"
        Return iniFileName
    End Function

    ''' <summary>
    ''' Writes a configuration into one section of an ini file. Returns False for an empty file
    ''' name, a Nothing configuration, or any exception, which is swallowed. An existing file is
    ''' loaded first, so its other sections are kept when the file is saved again.
    ''' </summary>
    Public Shared Function TryWriteConfigurationToIniFile(iniFileName As String, section As String, configuration As ModuleConfiguration) As Boolean
        If String.IsNullOrEmpty(iniFileName) OrElse configuration Is Nothing Then
            Return False
        End If
        Try
            Dim iniFile As New IniFile()
            If IO.File.Exists(iniFileName) Then
                iniFile.Load(iniFileName, False)
            End If
            Dim iniSection As IniFile.IniSection = iniFile.FindSection(section)
            If iniSection Is Nothing Then
                iniSection = iniFile.GetOrCreateSection(section)
            Else
                ' Clearing an existing section drops keys that are no longer in the configuration.
                iniSection.ClearKeys()
            End If
            For Each item As ModuleConfigurationItem In configuration
                Dim iniKey As IniFile.IniSection.IniKey = iniSection.GetOrCreateKey(item.Key)
                ' The key is created before this check, so an item with an empty value still
                ' appears in the section, just without a value set.
                If String.IsNullOrEmpty(item.Value) Then
                    Continue For
                End If
                iniKey.SetValue(item.Value)
            Next
            iniFile.Save(iniFileName)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds every key of the section to the given configuration without clearing it first. Returns
    ''' False when the file name is empty, the file or section is missing, or an exception is
    ''' swallowed. An exception part-way through may leave some keys already added.
    ''' </summary>
    Public Shared Function TryReadConfigurationFromIniFile(iniFileName As String, section As String, configuration As ModuleConfiguration) As Boolean
        If Not String.IsNullOrEmpty(iniFileName) AndAlso IO.File.Exists(iniFileName) Then
            Try
                Dim iniFile As New IniFile()
                iniFile.Load(iniFileName, False)
                Dim iniSection As IniFile.IniSection = iniFile.FindSection(section)
                If iniSection IsNot Nothing Then
                    For Each iniKey As IniFile.IniSection.IniKey In iniSection.GetKeys
                        configuration.Add(iniKey.GetName, iniKey.GetValue)
                    Next
                    Return True
                End If
            Catch ex As Exception
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Replaces the Configuration child node of parentNode with the configuration's items. The
    ''' node's child nodes and values are cleared first, so stale entries never survive. An empty
    ''' configuration removes the node altogether, so nothing is stored.
    ''' </summary>
    Public Shared Sub WriteConfigurationToSettings(parentNode As SettingsNode, configuration As ModuleConfiguration)
        Dim settingsNode As SettingsNode = Nothing
        settingsNode = parentNode.GetOrAddNode(KeyConfiguration)
        settingsNode.Nodes.Clear()
        settingsNode.Values.Clear()
        If configuration.Count = 0 Then
            parentNode.RemoveNode(settingsNode.Key)
            Return
        End If
        For Each item As ModuleConfigurationItem In configuration
            settingsNode.SetOrAddValue(item.Key, item.Value)
        Next
    End Sub

    ''' <summary>
    ''' Reads the Configuration child node back. Only string values are taken and other value types
    ''' are skipped. A missing node gives an empty configuration, never Nothing.
    ''' </summary>
    Public Shared Function GetConfigurationFromSettings(parentNode As SettingsNode) As ModuleConfiguration
        Dim settingsNode As SettingsNode = Nothing
        Dim configuration As ModuleConfiguration = New ModuleConfiguration
        If parentNode.TryGetNode(KeyConfiguration, settingsNode) Then
            For Each settingsValue As SettingsValueBase In settingsNode.Values
                If TypeOf settingsValue Is SettingsStringValue Then
                    configuration.Add(settingsValue.Name, CType(settingsValue, SettingsStringValue).Value)
                End If
            Next
        End If
        Return configuration
    End Function

    ''' <summary>
    ''' Infers the version from metadata keys in a fixed order. The first key wins, so a model whose
    ''' metadata has both keys is reported as DC4. A model with neither key gives None.
    ''' </summary>
    Public Shared Function GetIfcVersionFromModel(model As DataModel.Model) As Libraries.IFC4.IfcVersion
        Const column_DeploymentPackageOfProject_Natural_value As String = "DeploymentPackageOfProject"
        If model.Metadata.Contains(column_DeploymentPackageOfProject_Natural_value) Then
            Return Libraries.IFC4.IfcVersion.DC4
        End If
        Const column_MVD_Natural_value As String = "MVD"
        If model.Metadata.Contains(column_MVD_Natural_value) Then
            Return Libraries.IFC4.IfcVersion.IFC4
        End If
        Return Libraries.IFC4.IfcVersion.None
    End Function

End Class
