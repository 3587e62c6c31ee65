' Reads single rows of an Excel template worksheet into template section objects: IFC export
' settings, identity sources, custom, property set and element quantity identities, and identity
' metadata items. Each function reads cells from column index 2 onward through GetCellValue,
' passing the same dictionary v on every call, then builds an item and adds it to the Items of the
' section passed in. Missing or invalid values produce warnings that name the 1-based row, but the
' row is still added. Exceptions go to IgnoreException, and the function returns False. The caller
' gets True when the row was taken into the section.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Infragistics.Documents.Excel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace Excel
Partial Public Class ExcelEngine

    ''' <summary>
    ''' Add an IFC export setting row to the IFC export settings section
    ''' </summary>
    Private Shared Function AddIfcExportSettingItem(e As Worksheet, o As WorksheetRow, s As IfcExportSettings, v As Dictionary(Of String, String)) As Boolean

        ' Any exception while reading cells or adding the item is caught below, so one bad row
        ' does not stop the whole sheet from being read.
        Try
            ' get the setting and its value
            Dim settingName As String = GetCellValue(o.Cells(2), True, v)
            Dim settingValue As String = GetCellValue(o.Cells(3), True, v)

            ' Both the name cell and the value cell must be non-empty. A row that has a name but
            ' no value adds nothing and falls through to return False.
            If Not String.IsNullOrEmpty(settingName) And Not String.IsNullOrEmpty(settingValue) Then

                ' The name is trimmed and lower-cased so the Case labels below match regardless of
                ' spacing or capitals. For example, " Export Grids " becomes "export grids".
                settingName = settingName.Trim().ToLower()

                ' the file mark is not a yes/no setting
                If settingName = "ifc file mark" Then
                    ' The file mark keeps its trimmed value with its original casing. It returns
                    ' True at once, without the item-count check used for the yes/no settings.
                    s.FileMark = New IfcFileMark(settingValue.Trim())
                    Return True
                End If

                Dim isEnabled As Boolean
                ' The count taken before the Select is compared afterward to tell whether a Case
                ' matched. An unrecognised name adds nothing, so the row is reported as not read.
                Dim countBefore As Integer = s.Items.Count
                ' Only the word "yes", in any case and with surrounding spaces, enables a setting.
                ' Any other text, including "true", "1" or "no", gives False, and the setting is
                ' still added as disabled.
                isEnabled = settingValue.ToLower().Trim() = "yes"

                ' Most settings accept a short form and the same text prefixed with "export ". The
                ' "exclude" and "optimize" settings and "export model information" accept only the
                ' single spelling shown.
                Select Case settingName
                    Case "space boundaries", "export space boundaries"
                        s.AddItem(IfcExportSettings.Keys.ExportSpaceBoundaries, isEnabled)
                    Case "wall-to-wall connections", "export wall-to-wall connections"
                        s.AddItem(IfcExportSettings.Keys.ExportWallToWallConnections, isEnabled)
                    Case "grids", "export grids"
                        s.AddItem(IfcExportSettings.Keys.ExportGrids, isEnabled)
                    Case "original materials", "export original materials"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalMaterials, isEnabled)
                    Case "original classifications", "export original classifications"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalClassifications, isEnabled)
                    Case "original layer assignments", "export original layer assignments"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalLayerAssignments, isEnabled)
                    Case "original groups", "export original groups"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalGroups, isEnabled)
                    Case "original systems", "export original systems"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalSystems, isEnabled)
                    Case "original zones", "export original zones"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalZones, isEnabled)
                    Case "original electrical circuits", "export original electrical circuits"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalElectricalCircuits, isEnabled)
                    Case "original properties", "export original properties"
                        s.AddItem(IfcExportSettings.Keys.ExportOriginalProperties, isEnabled)
                    Case "colors", "colors of 3d objects", "export colors of 3d objects"
                        s.AddItem(IfcExportSettings.Keys.ExportColorsOf3dObjects, isEnabled)
                    Case "legacy colors", "legacy colors of 3d objects", "export legacy colors of 3d objects"
                        s.AddItem(IfcExportSettings.Keys.ExportLegacyColorsOf3dObjects, isEnabled)
                    Case "3d objects with no or invalid geometry", "export 3d objects with no or invalid geometry"
                        s.AddItem(IfcExportSettings.Keys.Export3dObjectsWithNoOrInvalidGeometry, isEnabled)
                    Case "exclude openings of excluded 3d objects"
                        s.AddItem(IfcExportSettings.Keys.ExcludeOpeningsOfExcluded3dObjects, isEnabled)
                    Case "exclude all openings"
                        s.AddItem(IfcExportSettings.Keys.ExcludeAllOpenings, isEnabled)
                    Case "optimize shared geometries"
                        s.AddItem(IfcExportSettings.Keys.OptimizeSharedGeometries, isEnabled)
                    Case "export model information"
                        s.AddItem(IfcExportSettings.Keys.ModelInfo, isEnabled)
                End Select

                ' the row was read if an item was added
                If s.Items.Count > countBefore Then
                    ' A matched name counts as read only if AddItem actually grew Items. If the
                    ' item list does not grow, the row is treated like an unknown setting.
                    Return True
                End If

            End If

            ' Reached when either cell is empty or the name matched no setting.
            Return False

        Catch ex As Exception
            ' WorksheetRow.Index is zero-based, so adding 1 gives the row number a user sees in
            ' Excel. For example, Index 9 is reported as row 10.
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Add an identity source row to the identity sources section
    ''' </summary>
    Private Shared Function AddIdentitySourceItem(e As Worksheet, o As WorksheetRow, s As AddIdentitySourcesToCube, v As Dictionary(Of String, String)) As Boolean

        ' Columns 2 to 6 hold the source key, name, level, reference URI and reference base URI.
        ' Every value is passed to the item as read, even when empty.
        Try
            ' get the values
            Dim sourceKey As String = GetCellValue(o.Cells(2), True, v)
            Dim sourceName As String = GetCellValue(o.Cells(3), True, v)
            Dim level As String = GetCellValue(o.Cells(4), True, v)
            Dim referenceUri As String = GetCellValue(o.Cells(5), True, v)
            Dim referenceBaseUri As String = GetCellValue(o.Cells(6), True, v)

            ' create the item
            Dim item As New AddIdentitySourceToCube(sourceKey, sourceName, level, referenceUri, referenceBaseUri)

            ' report warning if necessary
            If String.IsNullOrEmpty(sourceKey) Then ReportWarning($"Row {o.Index + 1}: missing Identity Source Key")
            ' These checks only warn. The item is added below even if its key or name is empty or
            ' its level or URIs fail validation.
            If String.IsNullOrEmpty(sourceName) Then ReportWarning($"Row {o.Index + 1}: missing Name")
            ' Level and URI validity are judged by the item itself, which is why the item is built
            ' before any warnings are reported.
            If Not item.IsLevelValid Then ReportWarning($"Row {o.Index + 1}: invalid value for Level = {level}")
            If Not item.IsReferenceUriValid Then ReportWarning($"Row {o.Index + 1}: invalid value for Reference URI = {referenceUri}")
            If Not item.IsReferenceBaseUriValid Then ReportWarning($"Row {o.Index + 1}: invalid value for Reference Base URI = {referenceBaseUri}")

            ' add the item
            s.Items.Add(item)
            ' True is returned whenever no exception occurred, regardless of how many warnings
            ' were reported for the row.
            Return True

        Catch ex As Exception
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Add a custom identity row to the custom identities section
    ''' </summary>
    Private Shared Function AddCustomIdentityItem(e As Worksheet, o As WorksheetRow, s As AddCustomIdentitiesToCube, v As Dictionary(Of String, String)) As Boolean

        ' Columns 2 to 6 are fixed. Any number of further values may follow from column 7 onward.
        Try
            ' get the values
            Dim value1 As String = GetCellValue(o.Cells(2), True, v)
            Dim identityKey As String = GetCellValue(o.Cells(3), True, v)
            Dim identityName As String = GetCellValue(o.Cells(4), True, v)
            Dim value4 As String = GetCellValue(o.Cells(5), True, v)
            Dim value5 As String = GetCellValue(o.Cells(6), True, v)

            ' read the remaining columns until an empty cell
            Dim extraValues As New List(Of String)
            ' Index 7 is the first column after the five fixed ones read above.
            Dim columnIndex As Integer = 7
            ' Reading stops at the first empty cell, so values after a gap are dropped. For
            ' example, with cells 7 and 8 filled, 9 empty and 10 filled, extraValues holds two
            ' entries. Each cell is read twice, once for the test and once for the value.
            Do While Not String.IsNullOrEmpty(GetCellValue(o.Cells(columnIndex), True, v))
                extraValues.Add(GetCellValue(o.Cells(columnIndex), True, v))
                columnIndex += 1
            Loop

            ' create the item
            Dim item As New AddCustomIdentityToCube(value1, identityKey, identityName, value4, value5, extraValues)

            ' report warning if necessary
            If String.IsNullOrEmpty(identityKey) Then ReportWarning($"Row {o.Index + 1}: missing Identity Key")
            ' Only the key and name are checked. Empty values in the other fixed columns, or no
            ' extra values at all, are accepted silently.
            If String.IsNullOrEmpty(identityName) Then ReportWarning($"Row {o.Index + 1}: missing Name")

            ' add the item
            s.Items.Add(item)
            Return True

        Catch ex As Exception
            ' The row number is 1-based, matching the warnings above, so exceptions and warnings
            ' for the same row report the same number.
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Add a property set identity row to the property set identities section
    ''' </summary>
    Private Shared Function AddPropertySetIdentityItem(e As Worksheet, o As WorksheetRow, s As AddPropertySetIdentitiesToCube, v As Dictionary(Of String, String)) As Boolean

        ' The row has eight fixed columns, 2 through 9, passed to the item in column order.
        Try
            ' get the values
            Dim value1 As String = GetCellValue(o.Cells(2), True, v)
            Dim identityKey As String = GetCellValue(o.Cells(3), True, v)
            Dim identityName As String = GetCellValue(o.Cells(4), True, v)
            Dim value4 As String = GetCellValue(o.Cells(5), True, v)
            Dim value5 As String = GetCellValue(o.Cells(6), True, v)
            ' Columns 7 and 8 name the property set and the property. Column 9 is passed through
            ' as value8 without any check.
            Dim propertySetName As String = GetCellValue(o.Cells(7), True, v)
            Dim propertyName As String = GetCellValue(o.Cells(8), True, v)
            Dim value8 As String = GetCellValue(o.Cells(9), True, v)

            ' create the item
            Dim item As New AddPropertySetIdentityToCube(value1, identityKey, identityName, value4, value5, propertySetName, propertyName, value8)

            ' report warning if necessary
            If String.IsNullOrEmpty(identityKey) Then ReportWarning($"Row {o.Index + 1}: missing Identity Key")
            If String.IsNullOrEmpty(identityName) Then ReportWarning($"Row {o.Index + 1}: missing Name")
            ' Property set and property names are warned about separately from the identity key
            ' and name, so a row can produce up to four warnings and still be added.
            If String.IsNullOrEmpty(propertySetName) Then ReportWarning($"Row {o.Index + 1}: missing PropertySet Name")
            If String.IsNullOrEmpty(propertyName) Then ReportWarning($"Row {o.Index + 1}: missing Property Name")

            ' add the item
            s.Items.Add(item)
            Return True

        Catch ex As Exception
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Add an element quantity identity row to the element quantity identities section
    ''' </summary>
    Private Shared Function AddElementQuantityIdentityItem(e As Worksheet, o As WorksheetRow, s As AddElementQuantityIdentitiesToCube, v As Dictionary(Of String, String)) As Boolean

        ' The layout mirrors the property set identity row: columns 2 to 9, with the quantity set
        ' and quantity names in columns 7 and 8.
        Try
            ' get the values
            Dim value1 As String = GetCellValue(o.Cells(2), True, v)
            Dim identityKey As String = GetCellValue(o.Cells(3), True, v)
            Dim identityName As String = GetCellValue(o.Cells(4), True, v)
            Dim value4 As String = GetCellValue(o.Cells(5), True, v)
            Dim value5 As String = GetCellValue(o.Cells(6), True, v)
            ' Column 7 is the quantity set name, column 8 the quantity name, and column 9 is
            ' passed as value8 without a check.
            Dim quantitySetName As String = GetCellValue(o.Cells(7), True, v)
            Dim quantityName As String = GetCellValue(o.Cells(8), True, v)
            Dim value8 As String = GetCellValue(o.Cells(9), True, v)

            ' create the item
            Dim item As New AddElementQuantityIdentityToCube(value1, identityKey, identityName, value4, value5, quantitySetName, quantityName, value8)

            ' report warning if necessary
            If String.IsNullOrEmpty(identityKey) Then ReportWarning($"Row {o.Index + 1}: missing Identity Key")
            If String.IsNullOrEmpty(identityName) Then ReportWarning($"Row {o.Index + 1}: missing Name")
            ' A row missing both the quantity set and quantity names gives two warnings but is
            ' still added to the section.
            If String.IsNullOrEmpty(quantitySetName) Then ReportWarning($"Row {o.Index + 1}: missing QuantitySet Name")
            If String.IsNullOrEmpty(quantityName) Then ReportWarning($"Row {o.Index + 1}: missing Quantity Name")

            ' add the item
            s.Items.Add(item)
            Return True

        Catch ex As Exception
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Add metadata item to identity in the data cube
    ''' </summary>
    Private Shared Function AddMetadataItemToCube(e As Worksheet, o As WorksheetRow, s As SetOrRemoveMetadataItems, v As Dictionary(Of String, String)) As Boolean

        ' Columns 2, 3 and 4 hold the identity, the metadata key and the metadata value. Each row
        ' always becomes an AddOrReplace action on an identity target.
        Try
            ' get the identity
            Dim soldMainRowIdentity As String = GetCellValue(o.Cells(2), True, v)
            Dim soldMainRowKey As String = GetCellValue(o.Cells(3), True, v)
            Dim soldMainRowValue As String = GetCellValue(o.Cells(4), True, v)

            ' add identity
            Dim item As New SetOrRemoveMetadataItem(TemplateItemAction.AddOrReplace,
                                                    MetadataTarget.Identity,
                                                    soldMainRowIdentity,
                                                    soldMainRowKey,
                                                    soldMainRowValue)

            ' report warning if necessary
            If String.IsNullOrEmpty(soldMainRowIdentity) Then ReportWarning($"Row {o.Index + 1}: missing Identity")
            ' The metadata value is not checked, so an empty value cell is passed to the item
            ' unchanged.
            If String.IsNullOrEmpty(soldMainRowKey) Then ReportWarning($"Row {o.Index + 1}: missing Metadata Key")

            ' add the item 
            s.Items.Add(item)
            ' The item is added after the warnings, so a row with a missing identity or key still
            ' ends up in the section.
            Return True

        Catch ex As Exception
            Call IgnoreException(o.Index + 1, ex)
            Return False
        End Try

    End Function

End Class
End Namespace
