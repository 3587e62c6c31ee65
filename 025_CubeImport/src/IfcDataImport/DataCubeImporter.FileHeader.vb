' Builds the single header row that describes an imported IFC file, and decides which source
' columns the importer keeps. FillFileHeaderRow reads header items from the model open under
' _modelHandle. It turns each returned ANSI pointer into text through
' ClassificationWriter.AnsiPointerToString and adds it under a column whose name comes from the
' string table. A missing item produces a warning instead of a cell, and the row also gets the
' file name and size. ShouldIncludeColumn compares a column's source identity key with attribute
' keys built from string table entries, accepting some keys only for tables that carry a given
' entity identity. The model must already be open in _modelHandle before FillFileHeaderRow runs.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports IfcIdentities = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities
Imports StringTable = StringResources.StringResources


Namespace IfcDataImport
Partial Friend Class DataCubeImporter
    Implements Belritro.simplebim.Developer.Core.Progress.IWithProgressReporting

    ''' <summary>
    ''' Each cell is keyed by the Key of a column looked up by name in SPFFHeaderTable, so every
    ''' name fetched from the string table must already exist as a column there. The row receives
    ''' only the cells whose items were found, so its cell count varies from file to file.
    ''' </summary>
    Private Sub FillFileHeaderRow(ByVal file As FileInfo, ByVal SPFFHeaderTable As Table, ByVal headerRow As Row)

        Dim SPFFColumn As ColumnBase
        ' Receives a native pointer from the engine; zero is treated as no value present for the
        ' requested item.
        Dim item As Int64 = 0
        Dim value As String = String.Empty
        Dim dateValue As DateTime

        SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(37574))
        ' FileInfo.Name drops the directory, so only the bare file name is stored.
        headerRow.Cells.Add(SPFFColumn.Key, file.Name)

        ' Index 9 is read before the others, which then follow in ascending order from 0 to 8, so
        ' its cell is added to the row first.
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 9, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(37624))
            value = CubeImport.ClassificationWriter.AnsiPointerToString(item)

            headerRow.Cells.Add(SPFFColumn.Key, value)

        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(37678))
        End If


        ' Reset before every call so that, if the engine leaves item unwritten, the pointer from
        ' the previous item is not read as this one's value.
        item = 0

        IfcEngine.GetSPFFHeaderItem(_modelHandle, 0, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(37738))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(37802))
        End If

        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 1, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(37872))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(37952))
        End If

        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 3, 0, sdaiSTRING, item)

        ' Only this item is parsed. DateTime.Parse uses the current culture, so text it cannot
        ' read throws out of the method and the items after it are never added. The stored value
        ' is the short date, a separator from the string table, then the short time.
        If item <> 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38040))
            dateValue = DateTime.Parse(CubeImport.ClassificationWriter.AnsiPointerToString(item))
            headerRow.Cells.Add(SPFFColumn.Key, dateValue.ToShortDateString() + StringTable.GetString(38100) + dateValue.ToShortTimeString())

        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38112))
        End If

        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 4, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38178))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38232))
        End If

        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 5, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38292))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38358))
        End If


        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 6, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38430))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38510))
        End If


        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 7, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38598))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38674))
        End If


        item = 0
        IfcEngine.GetSPFFHeaderItem(_modelHandle, 8, 0, sdaiSTRING, item)

        If Not item = 0 Then
            SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38758))
            headerRow.Cells.Add(SPFFColumn.Key, CubeImport.ClassificationWriter.AnsiPointerToString(item))
        Else
            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringTable.GetString(38826))
        End If


        item = 0
        SPFFColumn = SPFFHeaderTable.Columns(StringTable.GetString(38900))
        ' The size comes from FileInfo.Length in bytes, formatted by UnitUtility.BytesAsString. It
        ' is added unconditionally, with no warning path.
        headerRow.Cells.Add(SPFFColumn.Key, Belritro.simplebim.Developer.Core.Application.UnitUtility.BytesAsString(file.Length))


    End Sub

    ''' <summary>
    ''' Returns True when the column's source key matches the one attribute accepted in any table.
    ''' Otherwise it returns True only if the key matches one of the two attributes tied to the
    ''' first listed entity identity the table contains.
    ''' </summary>
    Private Function ShouldIncludeColumn(ByVal table As Table, ByVal column As ColumnBase) As Boolean

        If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(38926), StringTable.GetString(38944)) Then
            Return True
        End If

        ' The ElseIf chain tests only the first entity identity the table is found to contain. A
        ' table carrying two of these identities is judged solely by the earlier branch, so a
        ' column matching only the later pair is rejected.
        If table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(38956))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(38980), StringTable.GetString(39022)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39054), StringTable.GetString(39110)) Then
                Return True
            End If
        ElseIf table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(39146))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39164), StringTable.GetString(39206)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39238), StringTable.GetString(39294)) Then
                Return True
            End If
        ElseIf table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(39330))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39356), StringTable.GetString(39398)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39430), StringTable.GetString(39486)) Then
                Return True
            End If
        ElseIf table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(39522))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39560), StringTable.GetString(39602)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39634), StringTable.GetString(39690)) Then
                Return True
            End If
        ElseIf table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(39726))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39762), StringTable.GetString(39798)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39830), StringTable.GetString(39866)) Then
                Return True
            End If
        ElseIf table.Identities.Contains(IfcIdentities.GetEntityIdentityKey(StringTable.GetString(39898))) Then
            If column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(39968), StringTable.GetString(40038)) OrElse
                        column.Identities.SourceIdentity.SourceKey = IfcIdentities.GetAttributeIdentityKey(StringTable.GetString(40072), StringTable.GetString(40142)) Then
                Return True
            End If
        End If

        ' Reached when no key matched, including for tables that contain none of the listed entity
        ' identities.
        Return False


    End Function


End Class



End Namespace
