' Builds an XML search-set exchange file from entities selected in the design model. Callers first
' register entity types with AddEntityType, which become summary sets keyed by type name. They
' then register design entity groups with AddDesignEntityGroup, which become per-type group sets
' and, optionally, per-location child sets. Write emits everything in one pass; because both
' stores are SortedLists, types and groups come out ordered by key, and a group appears only when
' a summary set exists under the same entity name. NwsHelper normalises entity handles per host,
' and WriteSearchSet turns each handle list into a set of equals conditions.
Imports Altalin.BIM.WrapperAdapter
Imports Altalin.BIM.Models.Design
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.BIM.Engine.Models.Linking
Imports System.Xml

Public Class NwsExporter

#Region "Fields"

    Private oEngine As Engine.Engine
    ''' <summary>
    ''' Summary sets keyed by entity type name; each holds the deduplicated handles of one type and
    ''' carries no quantity attribute.
    ''' </summary>
    Private oSummarySearchSets As SortedList
    ''' <summary>
    ''' Two-level store: entity name maps to a SortedList of group sets keyed by "group name|group
    ''' key"; Write matches these outer keys against summary set names.
    ''' </summary>
    Private oSearchSets As SortedList

#End Region

#Region "Constants"

    Private Const ELEMENT_ROOT As String = "exchange"
    Private Const ELEMENT_SEARCH_SETS As String = "selectionsets"
    Private Const ELEMENT_SEARCH_SET_FOLDER As String = "viewfolder"
    Private Const ELEMENT_SEARCH_SET As String = "selectionset"
    Private Const ELEMENT_SEARCH_RULE As String = "findspec"
    Private Const ELEMENT_SEARCH_RULE_CONDITIONS As String = "conditions"
    Private Const ELEMENT_SEARCH_RULE_CONDITION As String = "condition"
    Private Const ELEMENT_CONDITION_CATEGORY As String = "category"
    Private Const ELEMENT_CONDITION_CATEGORY_NAME As String = "name"
    Private Const ELEMENT_CONDITION_PROPERTY As String = "property"
    Private Const ELEMENT_CONDITION_PROPERTY_NAME As String = "name"
    Private Const ELEMENT_CONDITION_VALUE As String = "value"
    Private Const ELEMENT_CONDITION_VALUE_DATA As String = "data"
    Private Const ELEMENT_LOCATOR As String = "locator"

    Private Const ATTRIBUTE_ROOT_XSD_SCHEMA As String = "xmlns:xsi"
    Private Const ATTRIBUTE_ROOT_NWS_SCHEMA As String = "xsi:noNamespaceSchemaLocation"
    Private Const ATTRIBUTE_ROOT_UNITS As String = "units"
    Private Const ATTRIBUTE_SEARCH_SET_FOLDER_NAME As String = "name"
    Private Const ATTRIBUTE_SEARCH_SET_NAME As String = "name"
    Private Const ATTRIBUTE_SEARCH_RULE_MODE As String = "mode"
    Private Const ATTRIBUTE_SEARCH_RULE_DISJOINT As String = "disjoint"
    Private Const ATTRIBUTE_CONDITION_COMPARISON As String = "test"
    Private Const ATTRIBUTE_CONDITION_OPERATOR As String = "flags"
    Private Const ATTRIBUTE_CATEGORY_NAME_INTERNAL As String = "internal"
    Private Const ATTRIBUTE_PROPERTY_NAME_INTERNAL As String = "internal"
    Private Const ATTRIBUTE_VALUE_DATA_TYPE As String = "type"

    Private Const OPERATOR_AND As String = "10"
    Private Const OPERATOR_OR As String = "74"

    ''' <summary>
    ''' Folder-level set names; Write appends counts to them, e.g. "&lt;All&gt; (120)" and
    ''' "&lt;Ungrouped&gt; (15/120)".
    ''' </summary>
    Private Const DEFAULT_SEARCH_SET_ALL As String = "<All>"
    Private Const DEFAULT_SEARCH_SET_UNGROUPED As String = "<Ungrouped>"

#End Region

#Region "Constructor"

    Public Sub New(ByVal Engine As Engine.Engine)
        oEngine = Engine
        oSummarySearchSets = New SortedList()
        oSearchSets = New SortedList()
    End Sub

#End Region

#Region "Interface methods"

    ''' <summary>
    ''' Tests the upper-cased application name in order. The exact simulator name is accepted before
    ''' any other test, names containing either rejected substring are refused, and every other
    ''' name, including an empty one, is accepted. A Nothing name throws on ToUpper.
    ''' </summary>
    Public Function HostApplicationSupported(ByVal Name As String, ByVal Version As String) As Boolean
        If Name.ToUpper() = "HOST APPLICATION SIMULATOR" Then Return True
        If Name.ToUpper().Contains("TEKLA") Then Return False
        If Name.ToUpper().Contains("MAGICAD") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stores a summary set only when the design model returns at least one entity for the type ID.
    ''' A type with no entities is not stored, so a later call with the same name is treated as new
    ''' rather than as a duplicate. A name already stored only raises a message box and leaves the
    ''' existing set unchanged.
    ''' </summary>
    Public Sub AddEntityType(ByVal EntityType As EntityType)
        If Not oSummarySearchSets.Contains(EntityType.Name) Then
            Dim oEntities As WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection = oEngine.DesignModel.GetEntitySelection(EntityType.ID)
            If oEntities.Count > 0 Then
                ' Handles are normalised for the current host, e.g. a numeric "255" becomes "FF"
                ' on ACA hosts. Group sets use the same conversion, so the ungrouped subtraction
                ' in Write compares like with like.
                oSummarySearchSets.Add(EntityType.Name, New NwsSearchSet(EntityType.Name, Nothing, Nothing, 0, Nothing, NwsHelper.GetNwsEntityHandles(oEntities, NwsHelper.GetTypeOfHost(oEngine.DesignModel.ApplicationName))))
            End If
        Else
            MsgBox("Duplicate object types aren't supported in this version. Contact your system administrator", MsgBoxStyle.Exclamation, "Altalin")
        End If
    End Sub

    ''' <summary>
    ''' The per-entity list is created before the selection is queried, so an entity name gets an
    ''' entry in oSearchSets even when the group selects nothing, and Write then opens that type's
    ''' folder. Location child sets are built only when WriteObjectsByLocation is true, and
    ''' AddSearchSetsForLocations does nothing when LocationAttribute is Nothing.
    ''' </summary>
    Public Sub AddDesignEntityGroup(ByVal DesignEntityGroup As DesignEntityGroup, ByVal WriteObjectsByLocation As Boolean, ByVal LocationAttribute As AttributeType)
        Dim oEntities As WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection
        Dim oSearchSetsForEntityType As SortedList
        Dim oSearchSet As NwsSearchSet

        If Not oSearchSets.Contains(DesignEntityGroup.DesignEntitySelectionRule.EntityName) Then oSearchSets.Add(DesignEntityGroup.DesignEntitySelectionRule.EntityName, New SortedList())
        oSearchSetsForEntityType = oSearchSets(DesignEntityGroup.DesignEntitySelectionRule.EntityName)
        If Not oSearchSetsForEntityType.Contains(DesignEntityGroup.Name & "|" & DesignEntityGroup.Key) Then
            ' Entities come from the project's selection for the group's rule, unlike
            ' AddEntityType, which queries the design model by type ID.
            oEntities = oEngine.Project.GetEntitySelection(DesignEntityGroup.DesignEntitySelectionRule)
            If oEntities.Count > 0 AndAlso oEntities.Count > 0 Then
                If Not IsNothing(DesignEntityGroup.DefaultAttribute) Then
                    ' With a default attribute, the set keeps its ID, name and quantity text,
                    ' which GetSearchSetName uses for the label; without one, the label shows only
                    ' the entity count.
                    oSearchSet = New NwsSearchSet(DesignEntityGroup.Name, DesignEntityGroup.DefaultAttribute.ID, DesignEntityGroup.DefaultAttribute.Name, DesignEntityGroup.DefaultAttributeQuantity, DesignEntityGroup.DefaultAttributeQuantityAsString, NwsHelper.GetNwsEntityHandles(oEntities, NwsHelper.GetTypeOfHost(oEngine.DesignModel.ApplicationName)))
                Else
                    oSearchSet = New NwsSearchSet(DesignEntityGroup.Name, Nothing, Nothing, 0, Nothing, NwsHelper.GetNwsEntityHandles(oEntities, NwsHelper.GetTypeOfHost(oEngine.DesignModel.ApplicationName)))
                End If
                If WriteObjectsByLocation Then oSearchSet.AddSearchSetsForLocations(oEngine.DesignModel.ApplicationName, oEngine.Project, DesignEntityGroup, LocationAttribute)
                ' The key suffix lets two groups with the same name coexist under one type.
                ' A group added twice is skipped by the check above.
                oSearchSetsForEntityType.Add(DesignEntityGroup.Name & "|" & DesignEntityGroup.Key, oSearchSet)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True after closing the file, or False when any step throws; the exception itself is
    ''' discarded. Output nests as exchange/selectionsets/viewfolder named SearchSetName, holding
    ''' the optional &lt;All&gt; and &lt;Ungrouped&gt; sets followed by one folder per summary set.
    ''' The state built by the Add methods is only read, never cleared, so a second call writes the
    ''' same content.
    ''' </summary>
    Public Function Write(ByVal FileName As String, ByVal SearchSetName As String, ByVal WriteSummarySearchSets As Boolean, ByVal WriteUngroupedSearchSet As Boolean) As Boolean
        Dim oSearchSetsForEntityType As SortedList
        Dim oSearchSet As NwsSearchSet
        Dim oSearchSetForLocation As NwsSearchSet
        Dim oLocationSearchSet As NwsSearchSet
        Dim oNewEntityHandles As ArrayList
        Dim oXMLWriter As XmlTextWriter
        Dim sSearchSetName As String
        Dim sMessage As String
        Dim i As Integer
        Dim j As Integer
        Dim iCountAll As Integer
        Dim sEntityHandle As String

        Try
            ' Create writer
            oXMLWriter = New XmlTextWriter(FileName, System.Text.Encoding.UTF8)
            ' Write beginning of document
            oXMLWriter.WriteStartDocument()
            ' Write root element
            oXMLWriter.WriteStartElement(ELEMENT_ROOT)
            ' Write root attributes
            oXMLWriter.WriteAttributeString(ATTRIBUTE_ROOT_XSD_SCHEMA, "http://www.w3.org/2001/XMLSchema-instance")
            oXMLWriter.WriteAttributeString(ATTRIBUTE_ROOT_NWS_SCHEMA, "http://download.autodesk.com/us/navisworks/schemas/nw-exchange-7.0.xsd")
            oXMLWriter.WriteAttributeString(ATTRIBUTE_ROOT_UNITS, "mm")
            ' Write selection sets element
            oXMLWriter.WriteStartElement(ELEMENT_SEARCH_SETS)
            ' Write search set folder
            oXMLWriter.WriteStartElement(ELEMENT_SEARCH_SET_FOLDER)
            ' Write search set folder name
            oXMLWriter.WriteAttributeString(ATTRIBUTE_SEARCH_SET_FOLDER_NAME, SearchSetName)
            ' Both special sets need the union of all summary handles, so it is built once when
            ' either one is requested.
            If WriteSummarySearchSets Or WriteUngroupedSearchSet Then
                ' Create all elements
                oNewEntityHandles = New ArrayList()
                ' AddNwsEntityHandles skips handles already present, so a handle shared by two
                ' types counts once in the total.
                For Each oSearchSet In oSummarySearchSets.Values
                    NwsHelper.AddNwsEntityHandles(oNewEntityHandles, oSearchSet.EntityHandles)
                Next
                If WriteSummarySearchSets Then WriteSearchSet(oXMLWriter, DEFAULT_SEARCH_SET_ALL & " (" & CStr(oNewEntityHandles.Count) & ")", oNewEntityHandles)
                ' Ungrouped is the union minus every handle of any group set whose entity name
                ' matches a summary set. For example, summary handles {A1, A2, A3} and {B1}, with
                ' groups of the first type covering A1 and A2, leave A3 and B1, written as
                ' "<Ungrouped> (2/4)". Handles of groups under entity names with no summary set
                ' are never subtracted.
                If WriteUngroupedSearchSet Then
                    ' The total is captured before removal, so the label shows remaining over
                    ' total.
                    iCountAll = oNewEntityHandles.Count
                    For Each oSearchSet In oSummarySearchSets.Values
                        If oSearchSets.Contains(oSearchSet.Name) Then
                            oSearchSetsForEntityType = oSearchSets(oSearchSet.Name)
                            For i = 0 To oSearchSetsForEntityType.Count - 1
                                oSearchSetForLocation = oSearchSetsForEntityType.GetByIndex(i)
                                For j = 0 To oSearchSetForLocation.EntityHandles.Count - 1
                                    sEntityHandle = oSearchSetForLocation.EntityHandles(j)
                                    ' Remove takes out only the first match, which is enough
                                    ' because the union holds each handle once.
                                    If oNewEntityHandles.Contains(sEntityHandle) Then oNewEntityHandles.Remove(sEntityHandle)
                                Next
                            Next
                        End If
                    Next
                    ' WriteSearchSet writes nothing for an empty list, so when every handle is
                    ' grouped no Ungrouped set appears.
                    WriteSearchSet(oXMLWriter, DEFAULT_SEARCH_SET_UNGROUPED & " (" & CStr(oNewEntityHandles.Count) & "/" & CStr(iCountAll) & ")", oNewEntityHandles)
                End If
            End If
            ' Write all other elements
            For Each oSearchSet In oSummarySearchSets.Values
                ' A type gets its own folder when summary sets are requested or when any group was
                ' registered under its entity name. Entity names present only in oSearchSets never
                ' get a folder, because this loop walks the summary sets.
                If WriteSummarySearchSets Or oSearchSets.Contains(oSearchSet.Name) Then
                    ' Write search set folder
                    oXMLWriter.WriteStartElement(ELEMENT_SEARCH_SET_FOLDER)
                    ' Write search set folder name
                    oXMLWriter.WriteAttributeString(ATTRIBUTE_SEARCH_SET_FOLDER_NAME, oSearchSet.Name)
                    If WriteSummarySearchSets Then
                        ' Name search set
                        sSearchSetName = "<" & oSearchSet.Name & "> (" & CStr(oSearchSet.EntityCount) & ")"
                        WriteSearchSet(oXMLWriter, sSearchSetName, oSearchSet.EntityHandles)
                    End If
                    If oSearchSets.Contains(oSearchSet.Name) Then
                        oSearchSetsForEntityType = oSearchSets(oSearchSet.Name)
                        For i = 0 To oSearchSetsForEntityType.Count - 1
                            oSearchSetForLocation = oSearchSetsForEntityType.GetByIndex(i)
                            ' A group with location children gets a subfolder holding the whole
                            ' group's set, named in angle brackets, followed by one set per
                            ' location in split order. Other groups are written as a single set
                            ' directly in the type folder.
                            If oSearchSetForLocation.SearchSetsForLocations.Count > 0 Then
                                ' Write search set folder
                                oXMLWriter.WriteStartElement(ELEMENT_SEARCH_SET_FOLDER)
                                ' Write search set folder name
                                oXMLWriter.WriteAttributeString(ATTRIBUTE_SEARCH_SET_FOLDER_NAME, oSearchSetForLocation.Name)
                                ' Write search set for design entity group
                                WriteSearchSet(oXMLWriter, GetSearchSetName(oSearchSetForLocation, True), oSearchSetForLocation.EntityHandles)
                                For j = 0 To oSearchSetForLocation.SearchSetsForLocations.Count - 1
                                    oLocationSearchSet = oSearchSetForLocation.SearchSetsForLocations.GetByIndex(j)
                                    ' Location sets already carry full labels built in
                                    ' NwsSearchSet, so their names are written unchanged.
                                    WriteSearchSet(oXMLWriter, oLocationSearchSet.Name, oLocationSearchSet.EntityHandles)
                                Next
                                ' Close search set folder
                                oXMLWriter.WriteEndElement()
                            Else
                                WriteSearchSet(oXMLWriter, GetSearchSetName(oSearchSetForLocation, False), oSearchSetForLocation.EntityHandles)
                            End If
                        Next
                    End If
                    ' Close search set folder
                    oXMLWriter.WriteEndElement()
                End If
            Next
            ' Close search set folder
            oXMLWriter.WriteEndElement()
            ' Close selection sets element
            oXMLWriter.WriteEndElement()
            ' Close root element
            oXMLWriter.WriteEndElement()
            ' Close writer
            oXMLWriter.Close()
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Writes one selectionset with a single findspec whose conditions hold one equals test per
    ''' handle. A Nothing or empty list writes nothing at all, so no empty set is ever emitted. The
    ''' category and property tested are chosen from the same host type that GetNwsEntityHandles
    ''' used to format the handles.
    ''' </summary>
    Private Sub WriteSearchSet(ByRef XmlWriter As XmlTextWriter, ByVal Name As String, ByVal ObjectIds As ArrayList)
        Dim i As Integer
        Dim sHostType As String
        Dim sCategory As String
        Dim sCategoryName As String
        Dim sProperty As String
        Dim sPropertyName As String
        Dim sObjectId As String
        Dim sDataType As String

        If Not IsNothing(ObjectIds) Then
            If ObjectIds.Count > 0 Then
                sHostType = NwsHelper.GetTypeOfHost(oEngine.DesignModel.ApplicationName)
                Select Case sHostType
                    Case "AC"
                        sCategory = "LcArGuidEx"
                        sCategoryName = "GUID"
                        sProperty = "LcOaSceneBaseUserName"
                        sPropertyName = "Name"
                        sDataType = "wstring"
                    Case "REV"
                        sCategory = "LcRevitId"
                        sCategoryName = "Element ID"
                        sProperty = "LcOaNat64AttributeValue"
                        sPropertyName = "Value"
                        sDataType = "wstring"
                    Case Else
                        sCategory = "LcOpDwgEntityAttrib"
                        sCategoryName = "Entity Handle"
                        sProperty = "LcOaNat64AttributeValue"
                        sPropertyName = "Value"
                        sDataType = "wstring"
                End Select
                ' Write search set element
                XmlWriter.WriteStartElement(ELEMENT_SEARCH_SET)
                ' Write search set name
                XmlWriter.WriteAttributeString(ATTRIBUTE_SEARCH_SET_NAME, Name)
                ' Write search element
                XmlWriter.WriteStartElement(ELEMENT_SEARCH_RULE)
                ' Write search mode
                XmlWriter.WriteAttributeString(ATTRIBUTE_SEARCH_RULE_MODE, "all")
                ' Write search disjoint
                XmlWriter.WriteAttributeString(ATTRIBUTE_SEARCH_RULE_DISJOINT, "0")
                ' Write conditions element
                XmlWriter.WriteStartElement(ELEMENT_SEARCH_RULE_CONDITIONS)
                ' For example, three handles produce three condition elements, the first flagged
                ' with OPERATOR_AND and the second and third with OPERATOR_OR.
                For i = 0 To ObjectIds.Count - 1
                    sObjectId = ObjectIds(i)
                    ' Write condition element
                    XmlWriter.WriteStartElement(ELEMENT_SEARCH_RULE_CONDITION)
                    ' Write comparison mode
                    XmlWriter.WriteAttributeString(ATTRIBUTE_CONDITION_COMPARISON, "equals")
                    ' Write condition operator
                    If i = 0 Then
                        XmlWriter.WriteAttributeString(ATTRIBUTE_CONDITION_OPERATOR, OPERATOR_AND)
                    Else
                        XmlWriter.WriteAttributeString(ATTRIBUTE_CONDITION_OPERATOR, OPERATOR_OR)
                    End If
                    ' Write category element
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_CATEGORY)
                    ' Write category element name
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_CATEGORY_NAME)
                    ' Each condition names its category and its property in two forms: the
                    ' internal name as an attribute and the display name as element text.
                    XmlWriter.WriteAttributeString(ATTRIBUTE_CATEGORY_NAME_INTERNAL, sCategory)
                    XmlWriter.WriteString(sCategoryName)
                    XmlWriter.WriteEndElement()
                    XmlWriter.WriteEndElement()
                    ' Write property  element
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_PROPERTY)
                    ' Write property element name
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_PROPERTY_NAME)
                    XmlWriter.WriteAttributeString(ATTRIBUTE_PROPERTY_NAME_INTERNAL, sProperty)
                    XmlWriter.WriteString(sPropertyName)
                    XmlWriter.WriteEndElement()
                    XmlWriter.WriteEndElement()
                    ' Write value element
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_VALUE)
                    ' Write value element data
                    XmlWriter.WriteStartElement(ELEMENT_CONDITION_VALUE_DATA)
                    ' Every host branch sets the data type to wstring, so each handle is written
                    ' as string data.
                    XmlWriter.WriteAttributeString(ATTRIBUTE_VALUE_DATA_TYPE, sDataType)
                    XmlWriter.WriteString(sObjectId)
                    XmlWriter.WriteEndElement()
                    XmlWriter.WriteEndElement()
                    ' Close condition element
                    XmlWriter.WriteEndElement()
                Next
                ' Close conditions element
                XmlWriter.WriteEndElement()
                ' Write locator element
                XmlWriter.WriteStartElement(ELEMENT_LOCATOR)
                ' Write locator contents
                XmlWriter.WriteString("/")
                ' Close locator element
                XmlWriter.WriteEndElement()
                ' Close search element
                XmlWriter.WriteEndElement()
                ' Close search set element
                XmlWriter.WriteEndElement()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a group set label: angle brackets mark the set that heads a location subfolder,
    ''' followed by the entity count. The quantity is added only when its attribute name and text
    ''' are both non-empty and the attribute ID is not "COUNT". For example, "Slabs" with 4 entities
    ''' and quantity "Volume"/"3.2" gives "Slabs (4, Volume = 3.2)"; with ID "COUNT" it gives "Slabs
    ''' (4)".
    ''' </summary>
    Private Function GetSearchSetName(ByVal SearchSet As NwsSearchSet, ByVal IsSummarySearchSet As Boolean) As String
        Dim sThis As String
        If IsSummarySearchSet Then
            sThis = "<" & SearchSet.Name & ">"
        Else
            sThis = SearchSet.Name
        End If
        If SearchSet.QuantityAttribute Is Nothing Or SearchSet.QuantityValueAsString Is Nothing Then
            Return sThis & " (" & CStr(SearchSet.EntityCount) & ")"
        ElseIf SearchSet.QuantityAttribute = "" Or SearchSet.QuantityValueAsString = "" Then
            Return sThis & " (" & CStr(SearchSet.EntityCount) & ")"
        ElseIf SearchSet.QuantityAttributeIsCount Then
            Return sThis & " (" & CStr(SearchSet.EntityCount) & ")"
        Else
            Return sThis & " (" & CStr(SearchSet.EntityCount) & ", " & SearchSet.QuantityAttribute & " = " & SearchSet.QuantityValueAsString & ")"
        End If
    End Function

#End Region

End Class
