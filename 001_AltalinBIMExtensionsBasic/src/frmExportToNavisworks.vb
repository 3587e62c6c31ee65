' Shows a dialog that gathers options for an XML search-set export from the engine's design model,
' and hands them back to the caller through read-only properties once it closes with OK. The
' constructor fills the window title, a default search-set name and an attribute list. Each
' attribute's label shows how many distinct groups result from splitting every entity type by that
' attribute. The status-bar buttons close the dialog, with CheckInput gating the Export button.
' The chosen options are saved and restored under an "ExportOptions" settings group through the
' layout-persistence interface.
Imports Altalin.BIM.Extensions.Basic.My.Resources
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.BIM.Models.Design
Imports Altalin.BIM.Engine
Imports Altalin.BIM.Engine.Models.Linking
Imports Infragistics.Win
Imports Altalin.v5.Platform.Configuration.Settings
Imports Altalin.v5.Platform.Enumerations
Imports Altalin.v5.Platform.Interfaces
Imports Altalin.v5.Platform.UI.Resources

''' <summary>
''' The caller reads the properties below only after ShowDialog returns OK; until then they reflect
''' whatever the controls currently hold.
''' </summary>
Public Class frmExportToNavisworks
    Inherits System.Windows.Forms.Form
    Implements IWithFormLayoutPersistence

#Region " Konstruktor / Destruktor "
    ''' <summary>
    ''' The engine must be stored before FillData runs, because FillData and the attribute counting
    ''' read the design model through it.
    ''' </summary>
    Sub New(ByVal voEngine As Altalin.BIM.Engine.Engine)
        InitializeComponent()

        proEngine = voEngine
        Me.Icon = My.Resources.NavisworksFreedom
        upbHeaderImageSmall.Image = My.Resources.NavisworksFreedom32
        InitStyle()
        ' FillData runs before the size and layout restore, so the attribute list already holds
        ' its items when a saved attribute ID is looked up.
        FillData()
        Me.InitFormSizeSettings(New Size(609, 450))
    End Sub
    ''' <summary>
    ''' The default size is applied first, so it stays in effect when no stored size exists; a
    ''' stored size then overrides it.
    ''' </summary>
    Private Sub InitFormSizeSettings(voDefaultSize As Size)
        Me.Size = voDefaultSize
        Altalin.v5.Platform.Configuration.Settings.Helper.RestoreFormSize(Me, SettingsBlockType.Dialogs)
        Altalin.v5.Platform.Configuration.Settings.Helper.RestoreFormLayout(Me, SettingsBlockType.Layout)
    End Sub
    Private Sub InitStyle()

        panelHeader.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.ctlHeaderImage)
        panelContent.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.ctlWizardPage)
        usbMain.Appearance.BackColor = ClsUICommon.ReturnGuideLineColor(ClsUICommon.PnuStyle.ctlWizardFooter)

    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns the text exactly as typed, untrimmed; the Export button is disabled while the
    ''' trimmed text is empty.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return txtFile.Text
        End Get
    End Property
    Public ReadOnly Property SearchSetName() As String
        Get
            Return txtSearchSet.Text
        End Get
    End Property
    
    Public ReadOnly Property WriteSummarySearchSets() As Boolean
        Get
            Return ctlWriteSummarySearchSets.Checked
        End Get
    End Property
    Public ReadOnly Property WriteUngroupedSearchSet() As Boolean
        Get
            Return ctlWriteUngroupedSearchSet.Checked
        End Get
    End Property
    Public ReadOnly Property WriteObjectsByLocation() As Boolean
        Get
            Return ctlWriteObjectsByLocation.Checked
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when the empty entry is selected, whether or not WriteObjectsByLocation is
    ''' checked.
    ''' </summary>
    Public ReadOnly Property LocationProperty() As AttributeType
        Get
            Return ReturnSelectedAttribute()
        End Get
    End Property
    Private Function ReturnSelectedAttribute() As AttributeType
        ' The leading list entry carries an empty key, so both Nothing and "" mean that no
        ' attribute was chosen.
        If Not IsNothing(comAttribute.Value) AndAlso CStr(comAttribute.Value) <> "" Then
            Dim AttributeKey As String = CStr(comAttribute.Value)
            ' The list values are attribute IDs (see FillCommonAttributes), so the selected value
            ' doubles as the collection key.
            Return proEngine.DesignModel.CommonAttributeCollection.Item(AttributeKey)
        End If
        Return Nothing
    End Function
#End Region

#Region " Member "
    Private proEngine As Altalin.BIM.Engine.Engine

#End Region

#Region " Methoden "
    Private Sub FillData()
        Me.Text = proEngine.ApplicationDisplayName
        ' The default search-set name is the fixed prefix joined to the model name; the user may
        ' overwrite it.
        txtSearchSet.Text = String.Concat("ALTALIN - ", proEngine.DesignModel.ModelName)
        FillCommonAttributes()
    End Sub
    Private Sub FillCommonAttributes()
        ' This first entry has an empty key and acts as the "no selection" choice that CheckInput
        ' rejects when export by location is on.
        comAttribute.Items.Add(New ValueListItem("", UIStrings.NAV00006))
        For Each voAttribute As KeyValuePair(Of String, AttributeType) In proEngine.DesignModel.CommonAttributeCollection
            Dim oAttribute As AttributeType = voAttribute.Value
            Dim AttributeName As String
            ' Each label is built by splitting every entity type by this attribute, so filling the
            ' list does that work once per attribute.
            Dim locationCount As Integer = GetLocationCount(oAttribute.ID)
            AttributeName = String.Format("{0} ({1})", oAttribute.Name, locationCount)
            comAttribute.Items.Add(New ValueListItem(oAttribute.ID, AttributeName))
        Next

        ' Initialisieren mit leerem Eintrag
        comAttribute.Value = ""
    End Sub
    ''' <summary>
    ''' Counts the distinct groups produced by splitting each entity type by the given attribute.
    ''' Groups equal to one already collected are dropped. Example: entity A splits into 3 groups
    ''' and entity B into 2, one of them equal to a group of A, giving 4.
    ''' </summary>
    Private Function GetLocationCount(AttributeID As String) As Integer
        Dim locationGroups As TemporaryDesignEntityGroupCollection = Nothing
        For Each Entity As EntityType In proEngine.DesignModel.EntityTypeDictionary.Values
            ' The first entity type's split result becomes the collection that later results are
            ' merged into.
            If locationGroups Is Nothing Then
                Dim pmEntitygroup As New TemporaryDesignEntityGroup
                pmEntitygroup.DesignEntitySelectionRule.EntityID = Entity.ID
                locationGroups = pmEntitygroup.Split(AttributeID, False, proEngine.Project)
            Else
                Dim pmEntitygroup As New TemporaryDesignEntityGroup
                pmEntitygroup.DesignEntitySelectionRule.EntityID = Entity.ID
                Dim additionGroups As TemporaryDesignEntityGroupCollection = pmEntitygroup.Split(AttributeID, False, proEngine.Project)
                For Each addGroup As TemporaryDesignEntityGroup In additionGroups
                    Dim bGroupdataAvailable As Boolean = False
                    For Each LocationDataGroup As TemporaryDesignEntityGroup In locationGroups
                        ' The comparison uses Equals with True, and a group is added only when no
                        ' match is found, which keeps duplicates out of the count.
                        If addGroup.Equals(LocationDataGroup, True) Then
                            bGroupdataAvailable = True
                            Exit For
                        End If
                    Next
                    ' Duplicate checks run against the growing collection, so groups added from
                    ' earlier entity types are also compared.
                    If bGroupdataAvailable = False Then locationGroups.Add(addGroup)
                Next
            End If
        Next
        ' With no entity types in the model, the collection is never created, so the count is 0.
        If locationGroups Is Nothing Then Return 0
        Return locationGroups.Count
    End Function
    Private Sub usbMain_ButtonClick(sender As Object, e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles usbMain.ButtonClick
        ' The panel key is upper-cased, so the matching is case-insensitive; keys other than these
        ' two are ignored.
        Dim s As String = UCase(e.Panel.Key)
        Select Case s
            Case "EXPORT"
                If CheckInput() Then
                    ' The dialog closes with OK only after validation; a failed check leaves it
                    ' open for correction.
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            Case "CANCEL"
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
        End Select
    End Sub
    Private Function CheckInput() As Boolean
        Dim bReturnValue As Boolean = True
        ' The overwrite question is asked only for a nonblank name that points to an existing
        ' file; answering No keeps the dialog open.
        If Len(Trim(txtFile.Text)) <> 0 Then
            If System.IO.File.Exists(txtFile.Text) Then
                Dim Result = MsgBox(UIStrings.NAV00005, MsgBoxStyle.YesNo, proEngine.ApplicationDisplayName)
                If Result = MsgBoxResult.No Then bReturnValue = False
            End If
        End If
        ' Each later check runs only if the earlier ones passed, so at most one message is shown
        ' per click.
        If bReturnValue = True Then
            If Len(Trim(txtSearchSet.Text)) = 0 Then
                MsgBox(UIStrings.NAV00004, MsgBoxStyle.OkOnly, proEngine.ApplicationDisplayName)
                txtSearchSet.Focus()
                bReturnValue = False
            End If

        End If
        ' An attribute is required only when export by location is checked.
        If bReturnValue = True AndAlso ctlWriteObjectsByLocation.Checked = True Then
            If IsNothing(comAttribute.Value) OrElse CStr(comAttribute.Value) = "" Then
                MsgBox(UIStrings.NAV00003, MsgBoxStyle.OkOnly, proEngine.ApplicationDisplayName)
                comAttribute.Focus()
                bReturnValue = False
            End If

        End If
        Return bReturnValue
    End Function
    Private Sub cmdBrowse_Click(sender As System.Object, e As System.EventArgs) Handles cmdBrowse.Click
        SaveFileDialog1.FileName = txtFile.Text
        SaveFileDialog1.DefaultExt = "XML"
        ' The resource string is a format whose placeholder receives the XML filter pattern.
        SaveFileDialog1.Filter = String.Format(UIStrings.NAV00007, "(*.xml)|*.xml")
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFile.Text = SaveFileDialog1.FileName
        End If
    End Sub
    Public Sub PersistLayout(ByRef FormGroup As ItemGroup) Implements IWithFormLayoutPersistence.PersistLayout
        SaveSettings(FormGroup)
    End Sub
    Public Sub RestoreLayout(ByRef FormGroup As ItemGroup) Implements IWithFormLayoutPersistence.RestoreLayout
        LoadSettings(FormGroup)
    End Sub
    ''' <summary>
    ''' Missing items leave the controls at their current values. A saved attribute is selected only
    ''' if its ID is still in the list built from the current model.
    ''' </summary>
    Private Sub LoadSettings(ByRef FormGroup As ItemGroup)
        If FormGroup.ContainsItemGroup("ExportOptions") Then
            Dim voOptionGroup As ItemGroup = FormGroup.GetItemGroup("ExportOptions")
            If voOptionGroup.ContainsStringItem("FILE") Then txtFile.Text = voOptionGroup.GetStringItem("FILE").Value
            If voOptionGroup.ContainsBooleanItem("ALLOBJECTS") Then ctlWriteSummarySearchSets.Checked = voOptionGroup.GetBooleanItem("ALLOBJECTS").Value
            If voOptionGroup.ContainsBooleanItem("UNGROUPEDOBJECTS") Then ctlWriteUngroupedSearchSet.Checked = voOptionGroup.GetBooleanItem("UNGROUPEDOBJECTS").Value
            If voOptionGroup.ContainsBooleanItem("BYLOCATION") Then ctlWriteObjectsByLocation.Checked = voOptionGroup.GetBooleanItem("BYLOCATION").Value
            If voOptionGroup.ContainsStringItem("ATTRIBUTE") Then
                Dim sAttributeID As String = voOptionGroup.GetStringItem("ATTRIBUTE").Value
                If Not IsNothing(comAttribute.Items.ValueList.FindByDataValue(sAttributeID)) Then
                    comAttribute.Value = sAttributeID
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The option group is created on first save, so GetItemGroup below always finds it.
    ''' </summary>
    Private Sub SaveSettings(ByRef FormGroup As ItemGroup)
        If Not FormGroup.ContainsItemGroup("ExportOptions") Then
            FormGroup.SetItemGroup("ExportOptions", "")
        End If
        Dim voOptionGroup As ItemGroup = FormGroup.GetItemGroup("ExportOptions")
        voOptionGroup.SetStringItem("FILE", txtFile.Text)
        voOptionGroup.SetBooleanItem("ALLOBJECTS", ctlWriteSummarySearchSets.Checked)
        voOptionGroup.SetBooleanItem("UNGROUPEDOBJECTS", ctlWriteUngroupedSearchSet.Checked)
        voOptionGroup.SetBooleanItem("BYLOCATION", ctlWriteObjectsByLocation.Checked)
        ' ATTRIBUTE is stored only while export by location is on and an attribute is selected;
        ' otherwise any old value is removed, so an outdated ID is not restored later.
        If ctlWriteObjectsByLocation.Checked Then
            voOptionGroup.SetBooleanItem("BYLOCATION", True)
            Dim ovAttribute As AttributeType = ReturnSelectedAttribute()
            If Not IsNothing(ovAttribute) Then
                voOptionGroup.SetStringItem("ATTRIBUTE", ovAttribute.ID)
            Else
                voOptionGroup.RemoveItem("ATTRIBUTE", False)
            End If
            ovAttribute = Nothing
        Else
            voOptionGroup.RemoveItem("ATTRIBUTE", False)
        End If
    End Sub
#End Region

#Region " Ereignisse "
    Private Sub ctlWriteObjectsByLocation_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ctlWriteObjectsByLocation.CheckedChanged
        ' Keeps the attribute list usable only while it matters for export by location.
        comAttribute.Enabled = ctlWriteObjectsByLocation.Checked
    End Sub
    ''' <summary>
    ''' Enables Export only when the file name has non-whitespace text; it is driven by text changes
    ''' in the file box.
    ''' </summary>
    Private Sub SetExportState()
        Dim newState As Boolean
        If Len(Trim(txtFile.Text)) = 0 Then
            newState = False
        Else
            newState = True
        End If
        usbMain.Panels("EXPORT").Enabled = newState
    End Sub
    Private Sub txtFile_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtFile.TextChanged
        SetExportState()
    End Sub
#End Region

End Class
