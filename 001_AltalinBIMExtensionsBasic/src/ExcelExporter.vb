Imports System.IO
Imports System.Reflection
Imports Altalin.BIM.Engine.Engine
Imports Altalin.BIM.Extensions.Basic.QuantitySet
Imports Infragistics.Win.UltraWinStatusBar
Imports Altalin.BIM.Engine.Models.Linking
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.v5.Platform.ExcelUtils.ExcelUtils
Imports Altalin.v5.Platform.Models.QTO.Project
Imports Altalin.v5.Platform.Utilities

''' <summary>
''' Exports the quantity takeoff of the engine's project to an Excel workbook. The log writer is
''' an instance field set up and cleared by each Export call, so calls on one instance must not
''' overlap.
''' </summary>
Public Class ExcelExporter

  ''' <summary>
  ''' The engine is the only data source here. Export reads the active rule set's groups and the
  ''' application display name from it, and WriteHeader and WriteGroupRows read the design model and
  ''' the project through it. The constructor stores it and nothing replaces it afterwards.
  ''' </summary>
  Private proEngine As Altalin.BIM.Engine.Engine
  ''' <summary>
  ''' Holds a log writer only while Export runs. It is Nothing before the first call and again after
  ''' each call ends. WriteHeader and WriteGroupRows write to it without checking for Nothing, so
  ''' they may only run from inside Export, which is their only caller here.
  ''' </summary>
  Private proLogiWriter As clsBWriteLog

#Region "Constructors"

  ''' <summary>
  ''' Only stores the engine. No workbook or log exists until Export is called, so one instance can
  ''' export several times, one call after another.
  ''' </summary>
  Public Sub New(ByVal Engine As Altalin.BIM.Engine.Engine)
    MyBase.New()

    Me.proEngine = Engine

  End Sub

#End Region

#Region "Public methods"

  ''' <summary>
  ''' Writes the active rule set's groups to a workbook and saves it to vFilename. Returns what
  ''' SaveFile reports. Any exception is logged and turned into False instead of propagating. An
  ''' empty vLocationAttributeID gives no location columns, and Nothing for voEntityAttributes
  ''' gives no attribute rows.
  ''' </summary>
  Public Function Export(ByVal vFilename As String,
                         ByVal vLocationAttributeID As String,
                         ByVal voEntityAttributes As dsEntityAttributes,
                         ByVal vWriteFlags As Boolean,
                         ByVal vWriteObjectTypes As Boolean,
                         ByVal vWriteComments As Boolean,
                         ByVal vFileFormat As Aspose.Cells.FileFormatType) As Boolean

    ' Both are filled by CreateFile through its ByRef parameters. They are then passed to every
    ' writer and, for the workbook, to SaveFile.
    Dim xlsWorkbook As Aspose.Cells.Workbook = Nothing
    Dim xlsWorksheet As Aspose.Cells.Worksheet = Nothing
    ' The solid pattern is used for the header row and the group rows. Attribute rows written by
    ' WriteGroupRows pass BackgroundType.None for their text cells instead.
    Dim lngBackGroundpattern As Aspose.Cells.BackgroundType = Aspose.Cells.BackgroundType.Solid

    ' Used only as the running counter that keeps the group keys unique. It counts every group,
    ' named or not, so groups named "Wall", "Wall" and one with no name get the keys "Wall0",
    ' "Wall1" and "x2".
    Dim lngCol As Integer = 0
    ' Starts on the header row. WriteGroupRows moves it to the last row it wrote.
    Dim intRow As Integer = 1 'current row
    Dim intFlagCol As Integer
    Dim intObjectTypeCol As Integer
    Dim intNameCol As Integer
    Dim intPropertyCol As Integer
    Dim intUnitCol As Integer
    Dim intTotalCol As Integer
    Dim intLastCol As Integer
    Dim intHeaderRow As Integer = 1

    ' Starts as False, so the method returns False unless SaveFile reports success.
    Dim blnOK As Boolean
    ' Both decimal counts are 0, so totals and location cells get no decimals.
    Const intLocationDecimals As Integer = 0
    Const intTotalDecimals As Integer = 0

    Dim strGroupname As String
    Dim voBimLocationCollection As SortedList
    Dim voGroupSortedList As SortedList

    Try

      ' Each call gets a fresh writer, and the Finally block below drops it again.
      Me.proLogiWriter = Nothing
      Me.proLogiWriter = New clsBWriteLog
      ' The log file sits next to the executing assembly.
      Me.proLogiWriter.StartLogWriting(Path.GetDirectoryName([Assembly].GetExecutingAssembly.Location) & "\" & "WriteExcelExportLog.txt")

      ' Every step is logged with a timestamp and a tab. After a failed export, the last step in
      ' the log comes just before the Catch entry, which shows how far the export got.
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Export starts")

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Create file")
      Call Me.CreateFile(vFileFormat, xlsWorkbook, xlsWorksheet)

      ' The keys are the unique group names built below. WriteGroupRows walks this list in key
      ' order, so it fixes the order of the group rows on the sheet.
      voGroupSortedList = New SortedList()
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Get groups: For Each voGroup As Engine.Models.Linking.DesignEntityGroup In Me.proEngine.Project.ActiveRuleSet.DesignEntityGroupDictionary.LiveValues")
      ' Only the active rule set's groups are exported. A group with an empty name is still
      ' exported, under a key starting with x.
      For Each voGroup As Engine.Models.Linking.DesignEntityGroup In Me.proEngine.Project.ActiveRuleSet.DesignEntityGroupDictionary.LiveValues
        If voGroup.Name.Length > 0 Then
          ' A running counter is appended because SortedList.Add throws on a duplicate key and
          ' groups may share a name, so the key must stay unique. The counter is compared as
          ' text, so "Wall10" sorts before "Wall2". This key order is the row order of the
          ' sheet.
          strGroupname = voGroup.Name & lngCol.ToString
        Else
          ' Nameless groups are keyed "x" plus the counter, so they sort among names starting
          ' with x.
          strGroupname = "x" & lngCol.ToString
        End If
        lngCol += 1
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & " Add group: " & strGroupname)
        voGroupSortedList.Add(strGroupname, voGroup)
      Next voGroup

      ' Left empty here. WriteHeader fills it with one entry per location name, and the same
      ' instance then goes to WriteGroupRows. The location cells line up with the header only
      ' because both methods walk it in the same sorted order.
      voBimLocationCollection = New SortedList()

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Write header-row")
      ' Must run before WriteGroupRows. It fills the column indices and the location collection
      ' that WriteGroupRows relies on.
      Call Me.WriteHeader(vLocationAttributeID,
                          vWriteFlags,
                          vWriteObjectTypes,
                          xlsWorksheet,
                          lngBackGroundpattern,
                          intHeaderRow,
                          intFlagCol,
                          intObjectTypeCol,
                          intNameCol,
                          intPropertyCol,
                          intUnitCol,
                          intTotalCol,
                          intLastCol,
                          voBimLocationCollection,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_ORANGE,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_GRAY_DARK,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE)

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Write group-rows")
      Call WriteGroupRows(vLocationAttributeID,
                          vWriteFlags,
                          vWriteObjectTypes,
                          vWriteComments,
                          xlsWorksheet,
                          lngBackGroundpattern,
                          voGroupSortedList,
                          intRow,
                          intFlagCol,
                          intObjectTypeCol,
                          intNameCol,
                          intPropertyCol,
                          intUnitCol,
                          intTotalCol,
                          intLastCol,
                          voBimLocationCollection,
                          voEntityAttributes,
                          intLocationDecimals,
                          intTotalDecimals,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_GRAY_LIGHT,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_RED,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_GREEN_MEDIUM,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLUE_MEDIUM,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_YELLOW,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
                          Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE,
                          intHeaderRow)

      ' Both collections have served their purpose once all rows are written, so they are released
      ' before the layout and save steps.
      voGroupSortedList = Nothing
      voBimLocationCollection = Nothing

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "AutoFitColumns")
      ' Auto-fit comes first, so the resize below works on fitted widths.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.AutoFitColumns(xlsWorksheet)

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "AutoFitRows")
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.AutoFitRows(xlsWorksheet)

      If intLastCol > intTotalCol Then
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Resize location columns")
        Call ResizeLocationColumns(xlsWorksheet, intTotalCol, intLastCol)
      End If

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Hyperlink to Altalin web site")
      ' Leaves one empty row between the last data row and the credit line.
      intRow += 2
      ' The credit line goes in the first column below the data. The engine's display name is
      ' appended to the fixed text.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
        xlsWorksheet, 0, intRow, "Created by " & Me.proEngine.ApplicationDisplayName,
        Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_WHITE, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLUE_MEDIUM,
        False, False, 11, Aspose.Cells.TextAlignmentType.Left, Aspose.Cells.TextAlignmentType.Center,
        False, 0, Aspose.Cells.BackgroundType.None)

      ' Attached to the credit cell written above, in the same column and row.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellHyperlink(xlsWorksheet, 0, intRow, "http://www.vendor.example/IFC_Takeoff")

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Save file: " & CType(vFileFormat, String) & " : " & vFilename)
      ' The result of the whole export is what SaveFile reports. An exception in any earlier step
      ' skips the save and lands in the Catch block.
      blnOK = Altalin.v5.Platform.ExcelUtils.ExcelUtils.SaveFile(xlsWorkbook, vFilename, vFileFormat)

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Exported OK")

    Catch ex As Exception
      ' Any exception after the Try begins ends the export here, so the workbook built so far is
      ' never saved and the method returns False.
      blnOK = False
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Export failed, exception: " & ex.Message)
    Finally
      ' The writer is dropped after every call. The next Export opens a new one.
      Me.proLogiWriter = Nothing
    End Try

    Return blnOK

  End Function

#End Region

  ''' <summary>
  ''' Gives every location column, from the one after Total through vLastColIndex, the width of
  ''' the widest of them. Exceptions are ignored, so a failure leaves the widths unchanged or only
  ''' partly set.
  ''' </summary>
  Private Shared Sub ResizeLocationColumns(ByRef voXlsWorksheet As Aspose.Cells.Worksheet,
                                           ByVal vTotalColIndex As Integer,
                                           ByVal vLastColIndex As Integer)

    ' Starts at 0, so the widest column found sets the width. When the range is empty, neither
    ' loop runs and no width changes. Example: widths of 8, 12 and 10 give all three columns a
    ' width of 12.
    Dim dblWidth As Double = 0
    Dim dblColWIdth As Double = 0
    Dim lngCol As Integer

    Try

      For lngCol = vTotalColIndex + 1 To vLastColIndex

        ' This runs after AutoFitColumns in Export, so the widths read here are the auto-fitted
        ' ones.
        dblColWIdth = Altalin.v5.Platform.ExcelUtils.ExcelUtils.GetColumnWidth(voXlsWorksheet, lngCol)

        If dblColWIdth > dblWidth Then
          dblWidth = dblColWIdth
        End If
      Next

      ' The second pass needs the maximum from the first, so every column is only set once all of
      ' them have been read.
      For lngCol = vTotalColIndex + 1 To vLastColIndex
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetColumnWidth(voXlsWorksheet, lngCol, dblWidth)
      Next
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Creates the workbook and its "Quantities" sheet and returns both through the ByRef
  ''' parameters.
  ''' </summary>
  Private Shared Sub CreateFile(ByVal vFileFormat As Aspose.Cells.FileFormatType,
                                ByRef voXlsWorkbook As Aspose.Cells.Workbook,
                                ByRef voXlsWorksheet As Aspose.Cells.Worksheet)

    ' The file format is fixed when the workbook is created. Export passes the same format again
    ' to SaveFile.
    voXlsWorkbook = Altalin.v5.Platform.ExcelUtils.ExcelUtils.CreateWorkbook(vFileFormat)

    'Add Worksheet
    If Altalin.v5.Platform.ExcelUtils.ExcelUtils.WorksheetExists(voXlsWorkbook, 0) Then
      ' A new workbook may already hold a first sheet. It is renamed instead of adding a second
      ' one.
      voXlsWorksheet = Altalin.v5.Platform.ExcelUtils.ExcelUtils.RenameAddWorksheet(voXlsWorkbook, 0, "Quantities")
    Else
      ' A sheet is added only when the new workbook has none at index 0. Either way the sheet ends
      ' up named "Quantities".
      voXlsWorksheet = Altalin.v5.Platform.ExcelUtils.ExcelUtils.AddWorksheet(voXlsWorkbook, "Quantities")
    End If

    'Format worksheet
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.FormatWorksheet(voXlsWorksheet, False, True, False)

  End Sub

  ''' <summary>
  ''' Writes the header row at vCurrentRowIndex and returns the column indices through its ByRef
  ''' parameters. It fills voBimLocationCollection with one entry per distinct location, keyed and
  ''' sorted by name. vLastColIndex ends on the last location column or on Total.
  ''' </summary>
  Private Sub WriteHeader(ByVal vLocationAttributeID As String,
                          ByVal vWriteFlags As Boolean,
                          ByVal vWriteObjectTypes As Boolean,
                          ByRef voXlsWorksheet As Aspose.Cells.Worksheet,
                          ByVal vPattern As Aspose.Cells.BackgroundType,
                          ByVal vCurrentRowIndex As Integer,
                          ByRef vFlagColIndex As Integer,
                          ByRef vObjectTypeColIndex As Integer,
                          ByRef vNameColIndex As Integer,
                          ByRef vPropertyColIndex As Integer,
                          ByRef vUnitColIndex As Integer,
                          ByRef vTotalColIndex As Integer,
                          ByRef vLastColIndex As Integer,
                          ByRef voBimLocationCollection As SortedList,
                          ByVal vHeaderTotalBackColor As Drawing.Color,
                          ByVal vHeaderTotalForeColor As Drawing.Color,
                          ByVal vHeaderLocationBackColor As Drawing.Color,
                          ByVal vHeaderLocationForeColor As Drawing.Color,
                          ByVal vHeaderBackColor As Drawing.Color,
                          ByVal vHeaderForeColor As Drawing.Color)

    Dim lngColIndex As Integer
    ' Stays True for every header cell written here. Group rows and attribute rows pass False in
    ' the same argument position.
    Dim blnKeepTogether As Boolean = True
    ' Used first as the index into each split result. It is then reset and reused as the key index
    ' when the location headers are written.
    Dim lngGroupAttr As Integer
    Dim lngLastLocationColIndex As Integer
    Dim strLocationName As String
    Dim voTmpBimLocationCollection As Engine.Models.Linking.TemporaryDesignEntityGroupCollection

    ' Collects the distinct locations across all entity types before they are keyed by name. It
    ' lives only for this call, and only voBimLocationCollection reaches the caller.
    voTmpBimLocationCollection = New Engine.Models.Linking.TemporaryDesignEntityGroupCollection

    'Default columns
    If vWriteFlags Then
      ' Example: with flags and object types both on, the columns are Flag 0, Name 1, Type 2,
      ' Property 3, Unit 4 and Total 5, and the first location goes to column 6. With both off,
      ' they are Name 0, Property 1, Unit 2 and Total 3.
      vFlagColIndex = 0
      vNameColIndex = 1
    Else
      vNameColIndex = 0
    End If
    If vWriteObjectTypes Then
      ' The object type column sits right after Name and pushes Property one column further right.
      vObjectTypeColIndex = vNameColIndex + 1
      vPropertyColIndex = vObjectTypeColIndex + 1
    Else
      vPropertyColIndex = vNameColIndex + 1
    End If

    vUnitColIndex = vPropertyColIndex + 1
    ' Total always sits two columns right of Property, with Unit between them.
    vTotalColIndex = vUnitColIndex + 1
    ' Provisional value only. It is replaced below by the last location column or by the Total
    ' column.
    vLastColIndex = vTotalColIndex + 1
    ' Location headers are written from here onward, starting with the first column right of
    ' Total.
    lngColIndex = vLastColIndex

    'Write headers
    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header flag")
    ' The Flag header gets 90 in the argument position where the text headers get 0. Total also
    ' gets 90, and the location headers get 45.
    If vWriteFlags Then
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
       vFlagColIndex, vCurrentRowIndex, "Flag",
       vHeaderBackColor, vHeaderForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Center,
       Aspose.Cells.TextAlignmentType.Bottom, False, 90, vPattern)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
         vFlagColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)
    End If

    If vWriteObjectTypes Then
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header object type")
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
         voXlsWorksheet, vObjectTypeColIndex, vCurrentRowIndex, "Type",
         vHeaderBackColor, vHeaderForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(
         voXlsWorksheet, vObjectTypeColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)
    Else
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header no object type")
    End If

    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header name")
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
       voXlsWorksheet, vNameColIndex, vCurrentRowIndex, "Name",
       vHeaderBackColor, vHeaderForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Left,
       Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(
         voXlsWorksheet, vNameColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)

    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header property")
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
         voXlsWorksheet, vPropertyColIndex, vCurrentRowIndex, "Property",
         vHeaderBackColor, vHeaderForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(
         voXlsWorksheet, vPropertyColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)

    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header unit")
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
         voXlsWorksheet, vUnitColIndex, vCurrentRowIndex, "Unit",
         vHeaderBackColor, vHeaderForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(
         voXlsWorksheet, vUnitColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)


    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header total")
    ' Total uses its own color pair, orange and white from Export, which sets it apart from the
    ' gray text headers.
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
         voXlsWorksheet, vTotalColIndex, vCurrentRowIndex, "Total",
         vHeaderTotalBackColor, vHeaderTotalForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Center,
         Aspose.Cells.TextAlignmentType.Bottom, False, 90, vPattern)
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(
         voXlsWorksheet, vTotalColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, False, False)

    'Location columns
    If vLocationAttributeID.Length > 0 Then

      ' Everything up to the Else runs only for a non-empty attribute ID. It builds the sorted
      ' location collection and writes one header per location.
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header locations, LocationAttributeID: " & vLocationAttributeID)

      Dim voTmpGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
      Dim voTmpObjectGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
      Dim voTmpObjectGroupsByLocations As Engine.Models.Linking.TemporaryDesignEntityGroupCollection

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header, For Each voEntity As Models.Design.Metadata.EntityType In Me.proEngine.DesignModel.EntityTypeDictionary.Values")
      ' Every entity type is split by the location attribute, so the header lists each location
      ' that occurs for any entity type, not only for the exported groups.
      For Each voEntity As Models.Design.Metadata.EntityType In Me.proEngine.DesignModel.EntityTypeDictionary.Values

        ' Cleared for each entity type, so nothing left from the previous type's split is used.
        voTmpGroup = Nothing
        voTmpObjectGroup = Nothing
        voTmpObjectGroupsByLocations = Nothing

        'Get objectgroup for this objecttype avoiding grouping
        voTmpGroup = New Engine.Models.Linking.TemporaryDesignEntityGroup
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Header, tmpObjectGroup EntityID: " & voEntity.ID)
        ' Only the entity type is set on the rule, so the split covers every entity of this type.
        voTmpGroup.DesignEntitySelectionRule.EntityID = voEntity.ID

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Header, tmpObjectGroup.Split")
        ' Split divides the type's entities by the location attribute. Each part it returns is
        ' treated as one location here. WriteGroupRows later compares the parts' selection
        ' criteria with those of the entries collected here.
        voTmpObjectGroupsByLocations = voTmpGroup.Split(vLocationAttributeID, False, Me.proEngine.Project)

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Header, Iterate through the locations")
        ' When the split returns no parts, this loop runs zero times and the type adds no
        ' location.
        For lngGroupAttr = 0 To voTmpObjectGroupsByLocations.Count - 1

          voTmpObjectGroup = voTmpObjectGroupsByLocations.Item(lngGroupAttr)

          ' A location shared by several entity types is added only once.
          If Not voTmpBimLocationCollection.Contains(voTmpObjectGroup, True) Then
            ' An equal part that turns up again for a later entity type is not added a second
            ' time.
            voTmpBimLocationCollection.Add(voTmpObjectGroup)
          End If

        Next

      Next

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header, For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpBimLocationCollection")

      ' The SortedList re-orders the collected locations by their generated name, whatever order
      ' the entity types produced them in.
      For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpBimLocationCollection
        ' The generated name is the text the user sees in the header row, and the same text
        ' becomes the key on the next line.
        strLocationName = voTempGroup.GeneratedName("", ">", True, Me.proEngine.Project)
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Header, locationname: " & strLocationName)
        ' Locations are keyed by their generated name. This fixes their left-to-right column
        ' order, and the name must be unique, since SortedList.Add throws on a duplicate key.
        voBimLocationCollection.Add(strLocationName, voTempGroup)
      Next

      Dim dblColWidthOfLocations As Integer = 45
      ' Starts on Total. When an attribute ID is set but no location is found, the last column
      ' falls back to Total, just as when no attribute is chosen.
      lngLastLocationColIndex = vTotalColIndex

      lngGroupAttr = 0
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header, For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voBimLocationCollection.Values")

      ' Example: with Total in column 5 and locations "A", "B" and "C", the headers go to columns
      ' 6, 7 and 8, and vLastColIndex ends as 8.
      For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voBimLocationCollection.Values
        ' GetKey(lngGroupAttr) lines up with the Values enumeration because both follow the
        ' sorted key order.
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
         voXlsWorksheet, lngColIndex, vCurrentRowIndex, voBimLocationCollection.GetKey(lngGroupAttr).ToString,
         vHeaderLocationBackColor, vHeaderLocationForeColor, blnKeepTogether, False, 11, Aspose.Cells.TextAlignmentType.Center,
         Aspose.Cells.TextAlignmentType.Bottom, False, dblColWidthOfLocations, vPattern)
        ' Updated for each header, so after the loop it holds the column of the last location.
        lngLastLocationColIndex = lngColIndex
        lngColIndex += 1
        lngGroupAttr += 1
      Next

      ' vLastColIndex ends on the last location header written, not one past it.
      vLastColIndex = lngLastLocationColIndex

    Else
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header no location attribute selected")
      ' Without locations the last column is Total, so the caller's "last > total" tests skip
      ' location resizing and column grouping.
      vLastColIndex = vTotalColIndex
    End If  'End If vLocationAttributeID.Length > 0 Then

    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Header, Last colindex: " & vLastColIndex.ToString)
    voTmpBimLocationCollection = Nothing

  End Sub

  Private Sub WriteGroupRows(ByVal vLocationAttributeID As String,
                             ByVal vWriteFlags As Boolean,
                             ByVal vWriteObjectTypes As Boolean,
                             ByVal vWriteComments As Boolean,
                             ByVal voXlsWorksheet As Aspose.Cells.Worksheet,
                             ByVal vPattern As Aspose.Cells.BackgroundType,
                             ByVal voGroups As SortedList,
                             ByRef vCurrentRowIndex As Integer,
                             ByVal vFlagColIndex As Integer,
                             ByVal vObjectTypeColIndex As Integer,
                             ByVal vNameColIndex As Integer,
                             ByVal vPropertyColIndex As Integer,
                             ByVal vUnitColIndex As Integer,
                             ByVal vTotalColIndex As Integer,
                             ByRef vLastColIndex As Integer,
                             ByVal voBimLocationCollection As SortedList,
                             ByVal voEntityAttributes As dsEntityAttributes,
                             ByVal vLocationDecimals As Integer,
                             ByVal vTotalDecimals As Integer,
                             ByVal vGroupBackColor As Drawing.Color,
                             ByVal vGroupForeColor As Drawing.Color,
                             ByVal vFlagWhiteColor As Drawing.Color,
                             ByVal vFlagRedColor As Drawing.Color,
                             ByVal vFlagGreenColor As Drawing.Color,
                             ByVal vFlagBlueColor As Drawing.Color,
                             ByVal vFlagYellowColor As Drawing.Color,
                             ByVal vHeaderLocationBackColor As Drawing.Color,
                             ByVal vHeaderLocationForeColor As Drawing.Color,
                             ByVal vHeaderRowIndex As Integer)

    Dim blnNoneLocationColumnNeeded As Boolean = False
    Dim lngLastCol_Locations As Integer
    Dim lngColIndex As Integer
    Dim intHeaderStartRow As Integer  'store header row with Grouping content to be append further
    Dim intDescriptionRow As Integer

    Dim strText As String
    Dim strUnit As String
    Dim dblQ As Double
    Dim dblTmpTotal As Double
    Dim voColor As System.Drawing.Color
    Dim blnISCount As Boolean
    Dim voDesignEntityType As Models.Design.Metadata.EntityType
    Dim voAttributeType As Models.Design.Metadata.AttributeType
    Dim voUnitDefinition As Altalin.v5.Platform.Utilities.UnitDefinition
    ' Nothing in this method changes it, so every numeric cell gets False in this argument.
    Dim blnIsDecimal As Boolean = False

    lngLastCol_Locations = vLastColIndex + 1

    'Get the defined specs for each level!! create tempr. groups and test them!
    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, For Each voGroup As Engine.Models.Linking.DesignEntityGroup In voGroups.Values")
    For Each voGroup As Engine.Models.Linking.DesignEntityGroup In voGroups.Values
      ' Incremented before writing, so the first group lands on the row below the header and
      ' vCurrentRowIndex ends on the last row written.
      vCurrentRowIndex += 1
      ' Remembers the group row so its attribute rows can be grouped under it.
      intHeaderStartRow = vCurrentRowIndex

      '***set objectcode and group-name***
      If vWriteFlags Then
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, flag: " & voGroup.UserFlag.ToString)
        ' Only the background of the flag cell shows the flag: Excluded is blue, verification
        ' required is red, completed is green, process required is white, warning is yellow, and
        ' no flag uses the group's own background.
        Select Case voGroup.UserFlag
          Case Altalin.v5.Platform.Enumerations.UserFlag.Excluded
            voColor = vFlagBlueColor
          Case Altalin.v5.Platform.Enumerations.UserFlag.ProcessVerificationRequired
            voColor = vFlagRedColor
          Case Altalin.v5.Platform.Enumerations.UserFlag.ProcessCompleted
            voColor = vFlagGreenColor
          Case Altalin.v5.Platform.Enumerations.UserFlag.ProcessRequired
            voColor = vFlagWhiteColor
          Case Altalin.v5.Platform.Enumerations.UserFlag.Warning
            voColor = vFlagYellowColor
          Case Altalin.v5.Platform.Enumerations.UserFlag.NoFlagSet
            voColor = vGroupBackColor
        End Select
        ' Writes an empty string. The cell exists only to carry the flag color and its borders.
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
         vFlagColIndex, vCurrentRowIndex, "",
         voColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
         vFlagColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, True, True)
      Else
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, WriteFlags = false")
      End If

      '***Write object types***
      If vWriteObjectTypes Then
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, object type: " & voGroup.DesignEntitySelectionRule.EntityName)
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
           vObjectTypeColIndex, vCurrentRowIndex, voGroup.DesignEntitySelectionRule.EntityName,
           vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
           Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
           vObjectTypeColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
           Aspose.Cells.CellBorderType.Thin, False, True, True, True)
      Else
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, WriteObjectTypes = false")
      End If

      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, name: " & voGroup.Name)
      ' The name cell is written for every group as its name stands, so a group with no name gets
      ' an empty cell even though its key began with x.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
         vNameColIndex, vCurrentRowIndex, voGroup.Name,
         vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
         vNameColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
         Aspose.Cells.CellBorderType.Thin, False, True, True, True)

      '***write description***
      If vWriteComments Then
        ' Checked for Nothing before Length. Groups without a description get no cell comment.
        If Not IsNothing(voGroup.Description) AndAlso voGroup.Description.Length > 0 Then
          Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, Description = " & voGroup.Description)
          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteComment(voXlsWorksheet,
             vNameColIndex, vCurrentRowIndex, voGroup.Description)
        Else
          Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, No description")
        End If
      Else
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, WriteComments = false")
      End If

      'Total quantity of object
      ' included in loop for groups of entities doesn't matter if the group has locations or not
      voDesignEntityType = Me.proEngine.DesignModel.GetEntityType(voGroup.DesignEntitySelectionRule.EntityID)
      ' The entity type is looked up by the group's EntityID. Its default quantity attribute
      ' decides the Property, Unit and Total cells of the group row, and the attribute used for
      ' every location cell.
      voAttributeType = voDesignEntityType.DefaultQuantityAttribute

      ' The Property cell of a group row holds the attribute's name, not the group's.
      strText = voAttributeType.Name

      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(
       voXlsWorksheet, vPropertyColIndex, vCurrentRowIndex, strText,
       vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
       Aspose.Cells.TextAlignmentType.Bottom, False, 0, vPattern)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
       vPropertyColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
       Aspose.Cells.CellBorderType.Thin, False, True, True, True)

      ' The COUNT attribute has no unit, and its total is the group's entity count rather than a
      ' calculated quantity. blnISCount carries this to the location split and to the
      ' attribute-row filter.
      If "COUNT".Equals(voAttributeType.ID) Then
        strUnit = ""
      Else
        ' For any attribute other than COUNT, the unit code comes from the unit definition found
        ' by unit type and unit name. The same definition is fetched again below for the quantity.
        voUnitDefinition = Altalin.v5.Platform.Utilities.UnitConverter.GetUnitDefinition(voAttributeType.UnitType, voAttributeType.UnitName)
        strUnit = voUnitDefinition.UnitCode
      End If

      ' For COUNT an empty unit cell is still written, so the unit column gets colors and borders
      ' on every group row.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
         vUnitColIndex, vCurrentRowIndex, strUnit,
         vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
         Aspose.Cells.TextAlignmentType.Center, False, 0, vPattern)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
       vUnitColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
       Aspose.Cells.CellBorderType.Thin, False, True, True, True)

      If "COUNT".Equals(voAttributeType.ID) Then
        ' Example: a group holding 14 entities shows 14 in Total under COUNT.
        dblQ = voGroup.DesignEntityCount
        blnISCount = True
      Else

        voUnitDefinition = Altalin.v5.Platform.Utilities.UnitConverter.GetUnitDefinition(voAttributeType.UnitType, voAttributeType.UnitName)

        ' The quantity is calculated in the unit definition fetched just above, so Total matches
        ' the unit shown in the Unit cell.
        dblQ = Altalin.BIM.Engine.Models.Linking.QuantityCalculator.CalculateDesignEntityGroupQuantity(voGroup,
                                     voAttributeType.ID,
                                     "",
                                     "",
                                     voUnitDefinition,
                                     Me.proEngine.Project).Quantity
        blnISCount = False
      End If

      ' Written with blnIsDecimal, which is False here. The number of decimals is set by the
      ' separate call below.
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
          vTotalColIndex, vCurrentRowIndex, dblQ,
         vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
         Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
       vTotalColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
       Aspose.Cells.CellBorderType.Thin, False, True, True, True)
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(
       voXlsWorksheet, vTotalColIndex, vCurrentRowIndex, vTotalDecimals)

      dblTmpTotal = dblQ

      'Locations
      If vLocationAttributeID.Length > 0 Then

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, locations")
        Dim voTmpObjectGroupsByLocations As Engine.Models.Linking.TemporaryDesignEntityGroupCollection
        Dim voTmpGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
        Dim dblTotalByLoc As Double
        Dim voTmbBimGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
        Dim voEntitySelectionCriterion As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion
        Dim voEntitySelectionCriterion2 As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion

        ' The split runs on a temporary copy, so the DefaultAttributeID set below is set on the
        ' copy, not on the group taken from the rule set.
        voTmpGroup = voGroup.GetTemporaryCopy(True)
        If blnISCount Then
          ' With COUNT, the copy is switched to COUNT before splitting, so the parts report entity
          ' counts just as the Total cell does.
          voTmpGroup.DefaultAttributeID = "COUNT"
        End If
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, tmpGroup.DefaultAttributeID: " & voTmpGroup.DefaultAttributeID)
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, tmpGroup.Slit")
        voTmpObjectGroupsByLocations = voTmpGroup.Split(vLocationAttributeID, False, Me.proEngine.Project)

        ' Reset for each group, so the location cells start one column right of Total on every
        ' row.
        lngColIndex = vTotalColIndex

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, For Each voTmbBimGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voBimLocationCollection.Values")
        ' Enumerates the same sorted collection as the header. lngColIndex starts at the Total
        ' column and is incremented first, so it matches each location's header column.
        For Each voTmbBimGroup In voBimLocationCollection.Values
          lngColIndex += 1
          dblTotalByLoc = 0
          ' The location entries are shared by all groups and attribute rows. Their attribute is
          ' therefore set again on each pass instead of carried over from the previous row.
          voTmbBimGroup.DefaultAttributeID = voAttributeType.ID
          Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpObjectGroupsByLocations")
          ' Every split part is scanned for each location, so the work grows with the number of
          ' locations times parts times criterion pairs.
          For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpObjectGroupsByLocations
            ' Each split part reports the same attribute as the Total column, so the location
            ' cells are subtracted from a like total.
            voTempGroup.DefaultAttributeID = voAttributeType.ID
            Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, For Each voEntitySelectionCriterion As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion In voTempGroup.DesignEntitySelectionRule.EntitySelectionCriteria")
            For Each voEntitySelectionCriterion In voTempGroup.DesignEntitySelectionRule.EntitySelectionCriteria
              Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, For Each voEntitySelectionCriterion2 As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion In voTmbBimGroup.DesignEntitySelectionRule.EntitySelectionCriteria")
              For Each voEntitySelectionCriterion2 In voTmbBimGroup.DesignEntitySelectionRule.EntitySelectionCriteria
                ' A split part belongs to a location column when one of its selection criteria
                ' has the same runtime type as one of that location's criteria and Equals it.
                ' The TypeName check comes first, so criteria of different kinds are never
                ' compared.
                If TypeName(voEntitySelectionCriterion) = TypeName(voEntitySelectionCriterion2) _
                    AndAlso voEntitySelectionCriterion.Equals(voEntitySelectionCriterion2) Then
                  ' Takes the quantity of the matching part, in the attribute set on it just
                  ' above.
                  dblTotalByLoc = voTempGroup.DefaultAttributeQuantity(Me.proEngine.Project)
                  Exit For
                End If
              Next
              ' The search stops at the first match with a non-zero quantity. A matching part
              ' whose quantity is 0 does not stop it. A location with no matching part keeps 0
              ' in its cell.
              If Not dblTotalByLoc = 0 Then Exit For
            Next
            ' Ends the scan over the parts as soon as this location has a value that is not zero.
            If Not dblTotalByLoc = 0 Then Exit For
          Next

          Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, TotalByLoc = " & dblTotalByLoc.ToString)
          ' The location cell is always written, 0 included, so each group row has a value under
          ' every location header.
          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
             lngColIndex, vCurrentRowIndex, dblTotalByLoc,
            vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
            Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)

          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
            lngColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
            Aspose.Cells.CellBorderType.Thin, False, True, True, True)
          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(voXlsWorksheet,
            lngColIndex, vCurrentRowIndex, vLocationDecimals)
          ' Runs for every location, including one where no part matched. Its cell then holds 0,
          ' which leaves the remainder unchanged.
          dblTmpTotal -= dblTotalByLoc
        Next

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, TmpTotal = " & dblTmpTotal.ToString)
        If Math.Round(dblTmpTotal, 2) <> 0 OrElse blnNoneLocationColumnNeeded Then
          'none location column needed
          If Not blnNoneLocationColumnNeeded Then
            blnNoneLocationColumnNeeded = True
            Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, Add location columne <none>")
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
              lngLastCol_Locations, vHeaderRowIndex, "<none>",
              vHeaderLocationBackColor, vHeaderLocationForeColor, True, False, 11, Aspose.Cells.TextAlignmentType.Center,
              Aspose.Cells.TextAlignmentType.Bottom, False, 45, vPattern)

            vLastColIndex += 1
          End If

          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
             lngLastCol_Locations, vCurrentRowIndex, dblTmpTotal,
            vGroupBackColor, vGroupForeColor, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
            Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)
          Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(voXlsWorksheet,
            lngLastCol_Locations, vCurrentRowIndex, vLocationDecimals)
        End If

        voTmpObjectGroupsByLocations = Nothing
        voTmpGroup = Nothing
      Else
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, No LocationAttributeID selected")
      End If

      'Write additional attributes
      If Not IsNothing(voEntityAttributes) Then

        Dim voAttributeRow As dsEntityAttributes.AttributeRow
        ' These are separate from the location variables above. A single copy per group then
        ' serves all of that group's attribute rows.
        Dim voTmpGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
        Dim voTmpObjectGroupsByLocations As Engine.Models.Linking.TemporaryDesignEntityGroupCollection

        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, Additional attribute-rows for each group")

        ' One temporary group serves all attribute rows of this group. Only its
        ' DefaultAttributeID changes per row.
        voTmpGroup = voGroup.GetTemporaryCopy(True)
        ' Attribute rows are taken from the Attribute table by this group's EntityID and sorted by
        ' Name, so extra attributes appear in alphabetical order under their group row.
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "  Group-rows, For Each voAttributeRow As dsEntityAttributes.AttributeRow In voEntityAttributes.Attribute.Select, EntityID = " & voGroup.DesignEntitySelectionRule.EntityID)

        ' hier attributerows selecteren per objecttype
        For Each voAttributeRow In voEntityAttributes.Attribute.Select("EntityID = '" & voGroup.DesignEntitySelectionRule.EntityID & "'", "Name")

          ' An attribute gets its own row only if it is selected and is not the group's default
          ' attribute. COUNT is also skipped when the group row already shows a count.
          If voAttributeRow.Selected _
              AndAlso Not voAttributeRow.AttributeID = voGroup.DefaultAttributeID _
              AndAlso (Not blnISCount Or Not "COUNT".Equals(voAttributeRow.AttributeID)) Then

            ' Each attribute that qualifies moves one row down. The group row's index stays in
            ' intHeaderStartRow for the row grouping below.
            vCurrentRowIndex += 1
            Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.name = " & voAttributeRow.Name)
            ' Attribute rows use a white background, black text and no pattern, which sets them
            ' apart from the colored group row. They get no flag, type or name cells.
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
              vPropertyColIndex, vCurrentRowIndex, voAttributeRow.Name,
              COLOR_WHITE, COLOR_BLACK, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
              Aspose.Cells.TextAlignmentType.Bottom, False, 0, Aspose.Cells.BackgroundType.None)
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
              vPropertyColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
              Aspose.Cells.CellBorderType.Thin, True, False, False, False)


            ' Switching the copy's attribute makes both the quantity and the split below report
            ' this attribute instead of the group's default.
            voTmpGroup.DefaultAttributeID = voAttributeRow.AttributeID
            ' The unit is the attribute type's UnitSymbol, found through the entity type and the
            ' attribute ID. The group row instead shows the unit code of a unit definition.
            strUnit = Me.proEngine.DesignModel.EntityTypeDictionary.Item(voGroup.DesignEntitySelectionRule.EntityID).AttributeTypeDictionary.Item(voAttributeRow.AttributeID).UnitSymbol
            Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.unit = " & strUnit)

            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
              vUnitColIndex, vCurrentRowIndex, strUnit,
              COLOR_WHITE, COLOR_BLACK, False, False, 11, Aspose.Cells.TextAlignmentType.Left,
              Aspose.Cells.TextAlignmentType.Center, False, 0, Aspose.Cells.BackgroundType.None)
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
             vUnitColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
             Aspose.Cells.CellBorderType.Thin, True, False, False, False)

            ' The total comes straight from the copy's DefaultAttributeQuantity, with no unit
            ' definition passed in, unlike the group row's total.
            dblQ = voTmpGroup.DefaultAttributeQuantity(Me.proEngine.Project)
            Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.total = " & CType(dblQ, String))

            ' The remainder starts over from this attribute's own total and never mixes with the
            ' group row's remainder.
            dblTmpTotal = dblQ

            ' The attribute's total goes in the same Total column as the group's, but in the white
            ' attribute-row colors.
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
              vTotalColIndex, vCurrentRowIndex, dblQ,
              COLOR_WHITE, COLOR_BLACK, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
              Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
              vTotalColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
              Aspose.Cells.CellBorderType.Thin, True, True, False, False)
            Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(voXlsWorksheet,
              vTotalColIndex, vCurrentRowIndex, vTotalDecimals)

            'Locations
            If vLocationAttributeID.Length > 0 Then
              Dim dblTotalByLoc As Double
              Dim voTmbBimGroup As Engine.Models.Linking.TemporaryDesignEntityGroup
              Dim voEntitySelectionCriterion As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion
              Dim voEntitySelectionCriterion2 As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion

              Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.locations")
              ' The split is repeated per attribute row because DefaultAttributeID changed on
              ' voTmpGroup.
              voTmpObjectGroupsByLocations = voTmpGroup.Split(vLocationAttributeID, False, Me.proEngine.Project)
              ' Reset for each attribute row, so its location cells line up under the same headers
              ' as the group row above.
              lngColIndex = vTotalColIndex

              Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, For Each voTmbBimGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voBimLocationCollection.Values")
              For Each voTmbBimGroup In voBimLocationCollection.Values
                lngColIndex += 1
                dblTotalByLoc = 0
                ' The shared location entry takes this row's attribute, replacing the one set for
                ' the previous row or group.
                voTmbBimGroup.DefaultAttributeID = voTmpGroup.DefaultAttributeID

                Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, voTmbBimGroup.DefaultAttributeID = " & voTmbBimGroup.DefaultAttributeID)
                Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpObjectGroupsByLocations")
                For Each voTempGroup As Engine.Models.Linking.TemporaryDesignEntityGroup In voTmpObjectGroupsByLocations

                  Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, For Each voEntitySelectionCriterion As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion In voTempGroup.DesignEntitySelectionRule.EntitySelectionCriteria")
                  For Each voEntitySelectionCriterion In voTempGroup.DesignEntitySelectionRule.EntitySelectionCriteria
                    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, For Each voEntitySelectionCriterion2 As Engine.Models.Linking.TemporaryDesignEntitySelectionCriterion In voTmbBimGroup.DesignEntitySelectionRule.EntitySelectionCriteria")
                    For Each voEntitySelectionCriterion2 In voTmbBimGroup.DesignEntitySelectionRule.EntitySelectionCriteria
                      ' The same rule as on the group row: a part counts for a location when one
                      ' of its criteria has the same type as one of the location's criteria and
                      ' Equals it, and the first match that is not zero wins.
                      If TypeName(voEntitySelectionCriterion) = TypeName(voEntitySelectionCriterion2) _
                          AndAlso voEntitySelectionCriterion.Equals(voEntitySelectionCriterion2) Then
                        dblTotalByLoc = voTempGroup.DefaultAttributeQuantity(Me.proEngine.Project)
                        Exit For
                      End If
                    Next
                    If Not dblTotalByLoc = 0 Then Exit For
                  Next
                  If Not dblTotalByLoc = 0 Then Exit For

                Next

                Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.totalbyloc = " & dblTotalByLoc.ToString)
                ' Written for every location, 0 included, just as on the group row.
                Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
                   lngColIndex, vCurrentRowIndex, dblTotalByLoc,
                  COLOR_WHITE, COLOR_BLACK, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
                  Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)
                Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
                  lngColIndex, vCurrentRowIndex, Altalin.v5.Platform.ExcelUtils.ExcelUtils.COLOR_BLACK,
                  Aspose.Cells.CellBorderType.Thin, False, True, False, False)
                Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(voXlsWorksheet,
                  lngColIndex, vCurrentRowIndex, vLocationDecimals)
                dblTmpTotal -= dblTotalByLoc
              Next
              Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, attributerow.tmpTotal = " & dblTmpTotal.ToString)
              If Math.Round(dblTmpTotal, 2) <> 0 Then
                If Not blnNoneLocationColumnNeeded Then
                  blnNoneLocationColumnNeeded = True
                  Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, Add location column <none>.")
                  Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteStringCell(voXlsWorksheet,
                    lngLastCol_Locations, vHeaderRowIndex, "<none>",
                    vHeaderLocationBackColor, vHeaderLocationForeColor, True, False, 11, Aspose.Cells.TextAlignmentType.Center,
                    Aspose.Cells.TextAlignmentType.Bottom, False, 45, vPattern)

                  vLastColIndex += 1

                End If

                Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.WriteDoubleCell(voXlsWorksheet,
                 lngLastCol_Locations, vCurrentRowIndex, dblTmpTotal,
                 COLOR_WHITE, COLOR_BLACK, False, False, 11, Aspose.Cells.TextAlignmentType.Right,
                 Aspose.Cells.TextAlignmentType.Center, False, vPattern, blnIsDecimal)
                Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetDoubleCellDecimals(voXlsWorksheet,
                  lngLastCol_Locations, vCurrentRowIndex, vLocationDecimals)
              End If

              voTmpObjectGroupsByLocations = Nothing
            Else
              Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "   Group-rows, no attributerow locations")
            End If 'End If location specifik
          End If

        Next   'next voAttributerows 

        voTmpGroup = Nothing

      Else
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, No additional attribute-rows")
      End If

      'Grouping: entity object-rows for each group
      If Not vCurrentRowIndex = intHeaderStartRow Then
        ' Reached only when attribute rows were written below the group row. Example: group row 5
        ' with attribute rows 6 to 8 groups rows 6 to 8, and the group row stays outside the
        ' group.
        intDescriptionRow = vCurrentRowIndex
        Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group-rows, group rows from " & (intHeaderStartRow + 1).ToString & " to " & intDescriptionRow.ToString)
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.GroupRows(voXlsWorksheet, intHeaderStartRow + 1, intDescriptionRow, False)

      End If

    Next
    'End For Each voGroup As Engine.Models.Linking.DesignEntityGroup In voGroups.Values


    'Put <none> location column borders for all rows
    If blnNoneLocationColumnNeeded Then
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Set borders to location column <none> for all rows")
      Call SetNoneLocationColumnBorders(voXlsWorksheet, vCurrentRowIndex, vHeaderRowIndex, lngLastCol_Locations)
    End If 'End If blnNoneLocationColumnNeeded Then

    'Grouping columns
    If vLastColIndex > vTotalColIndex Then
      Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Group location-columns")
      Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.GroupColumns(voXlsWorksheet, vTotalColIndex + 1, vLastColIndex, False)
    End If

    'Freeze the header
    Me.proLogiWriter.WriteToLog(Now.ToString & vbTab & "Freeze header-row")
    ' Frozen at the header row, so it stays visible while scrolling.
    Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.FreezePanes(voXlsWorksheet, vHeaderRowIndex, 0, 1, 0)

  End Sub

  ''' <summary>
  ''' Copies the borders of the column left of vNoneLocationColIndex onto that column, for the
  ''' rows below the header through vCurrentRowIndex. vCurrentRowIndex is only read.
  ''' </summary>
  Private Shared Sub SetNoneLocationColumnBorders(ByRef voXlsWorksheet As Aspose.Cells.Worksheet,
                                                  ByRef vCurrentRowIndex As Integer,
                                                  ByVal vHeaderRowIndex As Integer,
                                                  ByVal vNoneLocationColIndex As Integer)

    Dim lngRowIndex As Integer
    Dim lngLeftColor As System.Drawing.Color
    Dim lngRightColor As System.Drawing.Color
    Dim lngTopColor As System.Drawing.Color
    Dim lngBottomColor As System.Drawing.Color
    Dim lngLeftLineStyle As Aspose.Cells.CellBorderType
    Dim lngRightLineStyle As Aspose.Cells.CellBorderType
    Dim lngTopLineStyle As Aspose.Cells.CellBorderType
    Dim lngBottomLineStyle As Aspose.Cells.CellBorderType


    ' Any failure on a row silently ends the loop, so later rows do not get copied borders.
    Try
      For lngRowIndex = vHeaderRowIndex + 1 To vCurrentRowIndex

        ' Borders are read and written in the same order: right, top, left, bottom. Both calls
        ' must keep that order, or the sides get swapped.
        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.GetCellBorders(voXlsWorksheet, vNoneLocationColIndex - 1, lngRowIndex, lngRightColor, lngRightLineStyle, lngTopColor, lngTopLineStyle,
                                                     lngLeftColor, lngLeftLineStyle, lngBottomColor, lngBottomLineStyle)

        Call Altalin.v5.Platform.ExcelUtils.ExcelUtils.SetCellBorders(voXlsWorksheet,
         vNoneLocationColIndex, lngRowIndex, lngRightColor, lngRightLineStyle, lngTopColor, lngTopLineStyle,
         lngLeftColor, lngLeftLineStyle, lngBottomColor, lngBottomLineStyle)

      Next

    Catch ex As Exception
    End Try

  End Sub

End Class
