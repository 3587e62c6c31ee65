' Collects the options for an Excel export: a target file path, an optional location attribute,
' which numeric detail attributes to include per entity type, and three write flags. The
' constructor restores size and layout, then FillData builds the attribute dataset and the
' entity-type combo. FillData reads prLocationAttributeID and proQuantitiesSettingsItemGroup,
' which only LoadSettings sets, so saved choices must be loaded before FillData if they are to
' preselect anything. The grid is bound to the attribute table's default view and refiltered
' whenever the entity-type combo changes. Export confirms an overwrite, commits grid edits and
' closes with OK, after which the caller reads the public properties; SaveSettings writes the same
' choices back under an "ExportOptions" group.
Imports Infragistics.Win.UltraWinStatusBar
Imports Altalin.BIM.Engine
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.v5.Platform.Enumerations
Imports Altalin.BIM.UI.Resources
Imports Altalin.BIM.UI.Resources.Infragistics2009vol1
Imports Altalin.v5.Platform.UI.Resources
Imports Altalin.v5.Platform.Interfaces
Imports Altalin.v5.Platform.Configuration.Settings
Imports Altalin.v5.Platform.UI.Interfaces

Public Class frmExcelExtension

  Implements IWithFormLayoutPersistence

#Region "Members"


  ''' <summary>
  ''' Declared WithEvents so that its EntityTypeChanged event can refilter the attribute grid to the
  ''' newly chosen entity type.
  ''' </summary>
  Private WithEvents proEntityTypeComboWrapper As EntityTypeUltraComboWrapper

  Private proEngine As BIM.Engine.Engine

  ''' <summary>
  ''' Holds one ObjectType row per entity type and one Attribute row per numeric detail attribute,
  ''' each with a Selected flag; the caller reads the selections through ObjectTypeAttributes.
  ''' </summary>
  Private proDS As New dsEntityAttributes

  ''' <summary>
  ''' Set only by LoadSettings; it holds one subgroup per entity ID with a boolean item per
  ''' attribute ID. While it is Nothing, every attribute starts unselected.
  ''' </summary>
  Private proQuantitiesSettingsItemGroup As ItemGroup

  ''' <summary>
  ''' Saved location attribute ID from LoadSettings, used only to preselect comAttribute; an empty
  ''' value means no preselection.
  ''' </summary>
  Private prLocationAttributeID As String = ""

#End Region

#Region "Constructor"

  ''' <summary>
  ''' The size and layout restore runs before FillData so that the saved values are in place when
  ''' the lists are built.
  ''' </summary>
  Public Sub New(voEngine As BIM.Engine.Engine)


    InitializeComponent()

    Me.InitFormSizeSettings(New Size(659, 551))

    proEngine = voEngine

    Me.Icon = My.Resources.MsExcel

    Me.upbHeaderImageSmall.Image = My.Resources.MsExcel32

    Me.InitStyle()

    Me.FillData()

  End Sub
#End Region

#Region "Properties"

  Public ReadOnly Property FileName As String

    Get
      Return Me.txtFile.Text
    End Get

  End Property

  Public ReadOnly Property WriteFlags As Boolean

    Get
      Return Me.uchkWriteFlags.Checked
    End Get

  End Property

  Public ReadOnly Property WriteObjectTypes As Boolean

    Get
      Return Me.uchkWriteObjectTypes.Checked
    End Get

  End Property

  Public ReadOnly Property WriteComments As Boolean

    Get
      Return Me.uchkWriteComments.Checked
    End Get

  End Property

  ''' <summary>
  ''' Returns an empty string when the blank "no location attribute" entry is selected.
  ''' </summary>
  Public ReadOnly Property LocationAttributeID As String

    Get

      Dim loAttributeType As AttributeType = Me.ReturnSelectedAttribute

      If Not IsNothing(loAttributeType) Then
        Return loAttributeType.ID
      Else
        Return ""
      End If

    End Get

  End Property

  Public ReadOnly Property ObjectTypeAttributes As dsEntityAttributes

    Get
      Return proDS
    End Get

  End Property

#End Region

#Region "Private methods"

  ''' <summary>
  ''' The default size is assigned first so that it stays in effect when no saved size exists.
  ''' </summary>
  Private Sub InitFormSizeSettings(ByVal voDefaultSize As Size)

    Me.Size = voDefaultSize

    Settings.Helper.RestoreFormSize(Me, SettingsBlockType.WindowSizePosition)
    Settings.Helper.RestoreFormLayout(Me, SettingsBlockType.FormLayout)

  End Sub

  Private Sub InitStyle()

    panelHeader.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.Navigation)
    panelContent.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.Content)
    usbMain.Appearance.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.Actions)

  End Sub

  ''' <summary>
  ''' FillObjectTypesAndAttributes must run before FilterPropertyList, because it creates the combo
  ''' wrapper whose selected entity ID the filter reads.
  ''' </summary>
  Private Sub FillData()


    Me.Text = proEngine.ApplicationDisplayName

    Me.FillCommonAttributes()

    Me.FillObjectTypesAndAttributes()

    Me.FilterPropertyList(Me.proEntityTypeComboWrapper.ReturnSelectedEntityID)

    Me.uwgAttribute.DataSource = proDS.Attribute.DefaultView
    Me.proDS.Attribute.DefaultView.Sort = Me.proDS.Attribute.NameColumn.ColumnName

  End Sub


  ''' <summary>
  ''' Lists only Location-category common attributes, each shown as "Name (count)", for example
  ''' "Floor (12)", after a leading blank item that stands for no location attribute.
  ''' </summary>
  Private Sub FillCommonAttributes()

    Dim liCount As Integer
    Dim loAttributeType As AttributeType
    Dim lsNameWithCount As String

    Me.comAttribute.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

    comAttribute.Items.Add(New Infragistics.Win.ValueListItem("", My.Resources.UIStrings.EXC00004))

    For Each loEntry As KeyValuePair(Of String, AttributeType) In proEngine.DesignModel.CommonAttributeCollection
      loAttributeType = loEntry.Value
      If loAttributeType.Category = AttributeCategory.Location Then
        liCount = Me.GetLocationCount(loAttributeType.ID)
        lsNameWithCount = String.Format("{0} ({1})", loAttributeType.Name, liCount)
        comAttribute.Items.Add(New Infragistics.Win.ValueListItem(loAttributeType.ID, lsNameWithCount))
      End If
    Next


    ' The saved ID is restored only if it still exists among the items; otherwise the blank entry
    ' is selected.
    If prLocationAttributeID.Length > 0 AndAlso Not IsNothing(Me.comAttribute.Items.ValueList.FindByDataValue(prLocationAttributeID)) Then

      Me.comAttribute.Value = prLocationAttributeID

    Else
      Me.comAttribute.Value = ""
    End If

  End Sub

  ''' <summary>
  ''' Adds an ObjectType row for every entity type, but Attribute rows only for numeric Detail
  ''' attributes. Each row's Selected flag comes from the saved Quantities subgroup for that entity,
  ''' and defaults to False when no saved value exists.
  ''' </summary>
  Private Sub FillObjectTypesAndAttributes()

    Dim loSettingsGroup As ItemGroup
    Dim loEntityType As EntityType
    Dim loObjRow As dsEntityAttributes.ObjectTypeRow
    Dim lbIsSelected As Boolean
    Dim lsFirstEntityTypeID As String = ""


    Me.proEntityTypeComboWrapper = New EntityTypeUltraComboWrapper(proEngine, True, Me.comObjectType)


    For Each loTypeDicEntry As DictionaryEntry In proEngine.DesignModel.EntityTypeDictionary

      loEntityType = CType(loTypeDicEntry.Value, EntityType)

      loObjRow = proDS.ObjectType.AddObjectTypeRow(loEntityType.ID)

      ' Keeps the entity ID that sorts lowest under string comparison, so with IDs "WALL" and
      ' "DOOR" the combo starts on "DOOR".
      If lsFirstEntityTypeID.Length = 0 OrElse loEntityType.ID < lsFirstEntityTypeID Then
        lsFirstEntityTypeID = loEntityType.ID
      End If

      If Not IsNothing(proQuantitiesSettingsItemGroup) Then
        If proQuantitiesSettingsItemGroup.ContainsItemGroup(loEntityType.ID) Then
          loSettingsGroup = proQuantitiesSettingsItemGroup.GetItemGroup(loEntityType.ID)
        Else
          loSettingsGroup = Nothing
        End If
      Else
        loSettingsGroup = Nothing
      End If

      For Each loAttributeType As AttributeType In loEntityType.AttributeTypeDictionary.Values
        If loAttributeType.IsNumeric AndAlso loAttributeType.Category = AttributeCategory.Detail Then
          If Not IsNothing(loSettingsGroup) Then
            If loSettingsGroup.ContainsBooleanItem(loAttributeType.ID) Then
              lbIsSelected = loSettingsGroup.GetBooleanItem(loAttributeType.ID).Value
            Else
              lbIsSelected = False
            End If
          Else
            lbIsSelected = False
          End If
          proDS.Attribute.AddAttributeRow(loAttributeType.ID, _
                                     loObjRow, _
                                     lbIsSelected, _
                                     loAttributeType.Name)
        End If

      Next

    Next

    ' If the dictionary is empty, an empty ID is passed here.
    Me.proEntityTypeComboWrapper.SetSelectedEntityID(lsFirstEntityTypeID)

  End Sub

  ''' <summary>
  ''' Restricts the grid's view to Attribute rows belonging to the given entity ID.
  ''' </summary>
  Private Sub FilterPropertyList(ByVal vEntityID As String)

    Dim lsEntityName As String
    Dim lsFilter As String
    Dim loEntityType As EntityType

    If Not IsNothing(vEntityID) AndAlso _
       proEngine.DesignModel.EntityTypeDictionary.Contains(vEntityID) Then

      loEntityType = proEngine.DesignModel.EntityTypeDictionary.Item(vEntityID)

      lsEntityName = loEntityType.ID

      lsFilter = "EntityID = '" & lsEntityName & "'"

      proDS.Attribute.DefaultView.RowFilter = lsFilter

      loEntityType = Nothing

    Else

      ' This expression is always false, so the grid shows no rows when the ID is Nothing or is
      ' not in the dictionary.
      proDS.Attribute.DefaultView.RowFilter = "(1 = 2)"
      loEntityType = Nothing

    End If

  End Sub


  ''' <summary>
  ''' Counts the distinct location groups that the attribute produces across all entity types. For
  ''' each type, a temporary group selecting that type is split by the attribute. The first type's
  ''' groups are taken as they are; groups from later types are added only if none already held is
  ''' equal. For example, type A gives {L1, L2} and type B gives {L2, L3}, so the result is 3.
  ''' </summary>
  Private Function GetLocationCount(ByVal AttributeID As String) As Integer
    Dim loNewGroup As Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroup
    Dim loTempGroup As Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroup
    Dim loGroups As Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroupCollection
    Dim loCurrentGroups As Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroupCollection = Nothing
    Dim lbAlreadyExists As Boolean
    Dim liCount As Integer
    Dim loEntityType As EntityType


    For Each loEntityType In proEngine.DesignModel.EntityTypeDictionary.Values

      If IsNothing(loCurrentGroups) Then

        loNewGroup = New Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroup

        loNewGroup.DesignEntitySelectionRule.EntityID = loEntityType.ID

        loCurrentGroups = loNewGroup.Split(AttributeID, False, proEngine.Project)

      Else

        loNewGroup = New Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroup

        loNewGroup.DesignEntitySelectionRule.EntityID = loEntityType.ID

        loGroups = loNewGroup.Split(AttributeID, False, proEngine.Project)

        For Each loGroup As Altalin.BIM.Engine.Models.Linking.TemporaryDesignEntityGroup In loGroups

          lbAlreadyExists = False
          For Each loTempGroup In loCurrentGroups
            If loGroup.Equals(loTempGroup, True) Then
              lbAlreadyExists = True
              Exit For
            End If
          Next

          If lbAlreadyExists = False Then
            loCurrentGroups.Add(loGroup)
          End If

        Next

      End If

    Next

    ' Stays Nothing only when there are no entity types, which gives a count of 0.
    If IsNothing(loCurrentGroups) Then
      liCount = 0
    Else
      liCount = loCurrentGroups.Count
    End If

    Return liCount

  End Function

  ''' <summary>
  ''' Returns Nothing for a Nothing or empty combo value, which is the blank entry; any other value
  ''' is looked up in CommonAttributeCollection.
  ''' </summary>
  Private Function ReturnSelectedAttribute() As AttributeType

    Dim lsValue As String
    Dim loType As AttributeType

    If Not IsNothing(comAttribute.Value) AndAlso CStr(comAttribute.Value) <> "" Then

      lsValue = CStr(comAttribute.Value)

      loType = Me.proEngine.DesignModel.CommonAttributeCollection.Item(lsValue)
      Return loType

    Else

      Return Nothing

    End If

  End Function

  ''' <summary>
  ''' Runs from the Disposed handler to release the dataset and drop the references to the engine
  ''' and the combo wrapper.
  ''' </summary>
  Private Sub Terminate()
    If Not IsNothing(proDS) Then proDS.Dispose()
    proDS = Nothing
    proEntityTypeComboWrapper = Nothing
    proEngine = Nothing

  End Sub

#End Region

#Region "Interface implementations"

  Public Sub PersistLayout(ByRef FormGroup As ItemGroup) Implements IWithFormLayoutPersistence.PersistLayout

    Me.SaveSettings(FormGroup)

  End Sub

  Public Sub RestoreLayout(ByRef FormGroup As ItemGroup) Implements IWithFormLayoutPersistence.RestoreLayout

    Me.LoadSettings(FormGroup)

  End Sub

  ''' <summary>
  ''' Any missing key leaves the matching control or field at its current value. The Quantities
  ''' group is kept by reference and read later by FillObjectTypesAndAttributes.
  ''' </summary>
  Private Sub LoadSettings(ByRef FormGroup As ItemGroup)

    Dim loExportOptionsGroup As ItemGroup

    If FormGroup.ContainsItemGroup("ExportOptions") Then

      loExportOptionsGroup = FormGroup.GetItemGroup("ExportOptions")

      If loExportOptionsGroup.ContainsStringItem("FILE") Then
        Me.txtFile.Text = loExportOptionsGroup.GetStringItem("FILE").Value
      End If

      If loExportOptionsGroup.ContainsStringItem("LOCATIONATTRIBUTEID") Then
        prLocationAttributeID = loExportOptionsGroup.GetStringItem("LOCATIONATTRIBUTEID").Value
      End If

      If loExportOptionsGroup.ContainsItemGroup("Quantities") Then
        proQuantitiesSettingsItemGroup = loExportOptionsGroup.GetItemGroup("Quantities")
      End If

      If loExportOptionsGroup.ContainsBooleanItem("WRITEFLAGS") Then
        Me.uchkWriteFlags.Checked = loExportOptionsGroup.GetBooleanItem("WRITEFLAGS").Value
      End If
      If loExportOptionsGroup.ContainsBooleanItem("WRITEOBJECTTYPES") Then
        Me.uchkWriteObjectTypes.Checked = loExportOptionsGroup.GetBooleanItem("WRITEOBJECTTYPES").Value
      End If
      If loExportOptionsGroup.ContainsBooleanItem("WRITECOMMENTS") Then
        Me.uchkWriteComments.Checked = loExportOptionsGroup.GetBooleanItem("WRITECOMMENTS").Value
      End If


    End If

  End Sub


  ''' <summary>
  ''' Creates the ExportOptions and Quantities groups when they are missing, so the settings are
  ''' written whether or not a group existed before.
  ''' </summary>
  Private Sub SaveSettings(ByRef FormGroup As ItemGroup)

    Dim loAttributeType As AttributeType
    Dim loExportOptionsGroup As ItemGroup
    Dim loQuantitiesGroup As ItemGroup
    Dim loEntityGroup As ItemGroup


    If Not FormGroup.ContainsItemGroup("ExportOptions") Then
      FormGroup.SetItemGroup("ExportOptions")
    End If

    loExportOptionsGroup = FormGroup.GetItemGroup("ExportOptions")

    loExportOptionsGroup.SetStringItem("FILE", Me.txtFile.Text)

    loAttributeType = Me.ReturnSelectedAttribute

    If Not IsNothing(loAttributeType) Then
      loExportOptionsGroup.SetStringItem("LOCATIONATTRIBUTEID", loAttributeType.ID)
    Else
      ' Removing the item means the next load falls back to the blank entry instead of keeping an
      ' old ID.
      loExportOptionsGroup.RemoveItem("LOCATIONATTRIBUTEID")
    End If

    loAttributeType = Nothing

    If Not loExportOptionsGroup.ContainsItemGroup("Quantities") Then
      loExportOptionsGroup.SetItemGroup("Quantities")
    End If

    loQuantitiesGroup = loExportOptionsGroup.GetItemGroup("Quantities")

    ' Iterates the whole table rather than the filtered view, so the selections for every entity
    ' type are saved, not just the one shown.
    For Each loAttributeRow As dsEntityAttributes.AttributeRow In proDS.Attribute

      If Not loQuantitiesGroup.ContainsItemGroup(loAttributeRow.EntityID) Then
        loQuantitiesGroup.SetItemGroup(loAttributeRow.EntityID)
      End If

      loEntityGroup = loQuantitiesGroup.GetItemGroup(loAttributeRow.EntityID)

      loEntityGroup.SetBooleanItem(loAttributeRow.AttributeID, loAttributeRow.Selected)

    Next

    loExportOptionsGroup.SetBooleanItem("WRITEFLAGS", Me.uchkWriteFlags.Checked)
    loExportOptionsGroup.SetBooleanItem("WRITEOBJECTTYPES", Me.uchkWriteObjectTypes.Checked)
    loExportOptionsGroup.SetBooleanItem("WRITECOMMENTS", Me.uchkWriteComments.Checked)
  End Sub

#End Region

#Region "Event listeners"

  ''' <summary>
  ''' OverwritePrompt is off because CheckInput asks about an existing file at export time.
  ''' FilterIndex 1 selects the first filter entry, which is .xls.
  ''' </summary>
  Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click

    Me.SaveFileDialog1.FileName = Me.txtFile.Text

    Me.SaveFileDialog1.DefaultExt = "XLS"
    Me.SaveFileDialog1.Filter = String.Format(My.Resources.UIStrings.EXC00001, "(*.xls)|*.xls") & "|" & String.Format(My.Resources.UIStrings.EXC00006, "(*.xlsx)|*.xlsx")
    Me.SaveFileDialog1.FilterIndex = 1
    Me.SaveFileDialog1.OverwritePrompt = False

    If Me.SaveFileDialog1.ShowDialog = DialogResult.OK Then
      Me.txtFile.Text = SaveFileDialog1.FileName
    End If

  End Sub

  Private Sub txtFile_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFile.TextChanged
    Me.SetExportState()
  End Sub

  ''' <summary>
  ''' The Export panel is enabled only when the path contains characters other than whitespace.
  ''' </summary>
  Private Sub SetExportState()
    Dim lbState As Boolean

    If Len(Trim(Me.txtFile.Text)) = 0 Then
      lbState = False
    Else
      lbState = True
    End If

    Me.usbMain.Panels("EXPORT").Enabled = lbState
  End Sub

  ''' <summary>
  ''' The panel key is upper-cased so that the match does not depend on its case. CommitGridChanges
  ''' pushes any pending cell edit into proDS before the caller reads the selections.
  ''' </summary>
  Private Sub usbMain_ButtonClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles usbMain.ButtonClick

    Select Case UCase(e.Panel.Key)

      Case "EXPORT"
        If CheckInput() Then
          Me.CommitGridChanges()
          Me.DialogResult = DialogResult.OK
          Me.Close()
        End If

      Case "CANCEL"
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Select

  End Sub

  ''' <summary>
  ''' If the file exists and the user answers No, the method returns False and the dialog stays
  ''' open.
  ''' </summary>
  Private Function CheckInput() As Boolean

    Dim lbReturnValue As Boolean = True

    If Len(Trim(Me.txtFile.Text)) <> 0 AndAlso IO.File.Exists(Me.txtFile.Text) Then
      If MsgBox(My.Resources.UIStrings.NAV00005, MsgBoxStyle.YesNo, proEngine.ApplicationDisplayName) = MsgBoxResult.No Then
        lbReturnValue = False
      End If
    End If

    Return lbReturnValue

  End Function

  Private Sub CommitGridChanges()
    Me.uwgAttribute.UpdateData()
  End Sub

  Private Sub proEntityTypeComboWrapper_EntityTypeChanged(ByVal EntityID As String) Handles proEntityTypeComboWrapper.EntityTypeChanged

    Me.FilterPropertyList(Me.proEntityTypeComboWrapper.ReturnSelectedEntityID)

  End Sub

  ''' <summary>
  ''' Hides the ID columns, narrows the checkbox column, makes Name read-only and disallows adding
  ''' or deleting rows, so the row set stays as FillObjectTypesAndAttributes built it.
  ''' </summary>
  Private Sub uwgAttribute_InitializeLayout(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles uwgAttribute.InitializeLayout

    Dim loBand As Infragistics.Win.UltraWinGrid.UltraGridBand

    UIFunctions.SetBasicGridLayoutProperties(e.Layout)

    e.Layout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False

    e.Layout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
    e.Layout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
    e.Layout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    e.Layout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None

    loBand = e.Layout.Bands(proDS.Attribute.TableName)

    loBand.Columns.Item(proDS.Attribute.AttributeIDColumn.ColumnName).Hidden = True
    loBand.Columns.Item(proDS.Attribute.EntityIDColumn.ColumnName).Hidden = True
    loBand.Columns.Item(proDS.Attribute.SelectedColumn.ColumnName).Width = 4
    loBand.Columns.Item(proDS.Attribute.NameColumn.ColumnName).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

    loBand.ColHeadersVisible = False

    loBand.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
    loBand.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No

    loBand = Nothing

  End Sub

  Private Sub frmExcelExtension_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    Me.Terminate()

  End Sub

  ''' <summary>
  ''' Walks the filtered default view, so only the attributes of the entity type currently shown are
  ''' changed.
  ''' </summary>
  Private Sub cmdSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click

    Dim loAttributeRow As dsEntityAttributes.AttributeRow

    For Each loRowView As DataRowView In proDS.Attribute.DefaultView
      loAttributeRow = loRowView.Row
      loAttributeRow.Selected = True
      loAttributeRow = Nothing
    Next

  End Sub

  ''' <summary>
  ''' Like Select All, this changes only the rows visible for the current entity type.
  ''' </summary>
  Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearAll.Click

    Dim loAttributeRow As dsEntityAttributes.AttributeRow

    For Each loRowView As DataRowView In proDS.Attribute.DefaultView
      loAttributeRow = loRowView.Row
      loAttributeRow.Selected = False
      loAttributeRow = Nothing
    Next

  End Sub

#End Region


End Class
