' Converts between a model view and the serializable SimplebimTemplate object graph, and between
' that graph and the engine's TemplateItemBase commands. GetTemplateXmlFromModelView walks the
' view's group categories, groups and group properties. The Tr-prefixed helpers append XML items
' to one shared list and use two hash sets so that each identity source and identity is defined
' once, ahead of the first AddProperty that needs it. SaveTemplateXmlToFile and
' ReadTemplateXmlFile move the graph to and from disk through XmlSerializer.
' ReadTemplateItemsFromXMLFile walks the deserialized items in file order and hands each supported
' kind to an X-prefixed converter, so the engine commands keep the file's order.
Imports System.IO
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports ModelRowQuery = Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery
Imports ModelRowQueryBase = Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBase
Imports ModelRowQueryBranch = Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBranch

Namespace Xml

    Public Class XmlEngine

        ''' <summary>
        ''' Private and empty, so the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Builds a template that describes the view, in a fixed order. It writes the model
        ''' metadata first, then an AddGroupCategory with its properties for each category that has
        ''' a filtered-in group. Last comes an AddGroup for each filtered-in group, with its
        ''' membership query, metadata, properties and property values. Everything is collected in
        ''' templateItems1 and copied into the root TemplateItems at the end, so categories always
        ''' come before the groups that refer to them.
        ''' </summary>
        Public Shared Function GetTemplateXmlFromModelView(modelView As ModelView) As SimplebimTemplate

            Dim templateXml As SimplebimTemplate
            Dim rootTemplateItems As TemplateItems
            ' Receives each row's GlobalId string from TryGetString in the manual-group loop. It
            ' is reused across rows and groups and is read only right after a successful call.
            Dim oneItemName As String = Nothing
            ' Holds the source keys of identity sources already written. TrXAddProperty checks and
            ' fills it, so each DefineIdentitySource appears once in the whole template even when
            ' many properties share a source.
            Dim templateSources As New HashSet(Of String)
            ' Plays the same role for DefineIdentity items, keyed by identity SourceKey. It is
            ' shared across categories and groups, so a property added to two groups yields one
            ' DefineIdentity and two AddProperty items.
            Dim templateIdentities As New HashSet(Of String)

            ' The key follows the view's instance Guid and the name follows its model.
            templateXml = New SimplebimTemplate With {.Key = modelView.InstanceGuid.ToString, .Name = modelView.Model.Name}
            rootTemplateItems = New TemplateItems
            templateXml.TemplateItems = rootTemplateItems

            ' A growing list is used because the item count is known only after every category,
            ' group and property has been visited. It is turned into the array the serializer
            ' expects at the very end.
            Dim templateItems1 As New List(Of Object)

            'Meta data
            TrXAddMetadata(SetOrRemoveMetadataTarget.Model, SetOrRemoveMetadataAction.AddOrReplace,
                    Nothing, modelView.Model.Metadata, templateItems1)

            ' Categories are written before any group, so the AddGroup items below, which name
            ' categories by SourceKey, follow the categories they reference.
            For Each groupCategory In modelView.Model.GroupCategories
                ' The loop below only tests membership, so one filtered-in group is enough to keep
                ' the category.
                Dim groupCategoryGroups = groupCategory.GetGroups(True)
                Dim groupAdded As Boolean = False

                For Each item In groupCategoryGroups
                    If modelView.FilteredInGroups.Contains(item) Then
                        groupAdded = True
                        Exit For
                    End If
                Next

                ' A category none of whose groups survives the view's filter is left out, together
                ' with its properties. For example, a category with groups A and B where only B is
                ' filtered in is still written, while one with neither is skipped.
                If Not groupAdded Then
                    Continue For
                End If

                Dim newGroupCategory = New AddGroupCategory
                templateItems1.Add(newGroupCategory)
                newGroupCategory.Name = groupCategory.Name
                ' Categories are keyed by classification SourceKey, and the parent link uses the
                ' same kind of key, so a reader can rebuild the hierarchy from keys alone.
                newGroupCategory.Key = groupCategory.Classification.SourceKey

                If groupCategory.Classification.HasParent Then
                    newGroupCategory.ParentKeyOrName = groupCategory.Classification.Parent.SourceKey
                End If

                ' Category properties target the category's SourceKey with type
                ' ObjectGroupCategory. The shared hash sets keep identity definitions from
                ' repeating across categories.
                For Each prop In groupCategory.Properties
                    TrXAddProperty(groupCategory.Classification.SourceKey, AddPropertyTargetType.ObjectGroupCategory,
                           prop.Identity, prop.DataType, prop.Unit(modelView.Model), prop.AggregationType, templateItems1,
                           templateSources, templateIdentities)
                Next
            Next

            ' Each filtered-in group becomes one AddGroup. Groups filtered out of the view are not
            ' written, even when their category is.
            For Each rowGroup In modelView.FilteredInGroups

                Dim newGroup = New AddGroup
                templateItems1.Add(newGroup)
                newGroup.Name = rowGroup.Name

                ' The parent is identified by name and, when it has a classification, by its
                ' category SourceKey. This is the same name-plus-key pair GroupIdentity uses for
                ' the group itself further down.
                If rowGroup.ModelGroup.HasParentGroup Then
                    newGroup.ParentName = rowGroup.ModelGroup.ParentGroup.Name
                    If rowGroup.ModelGroup.ParentGroup.HasClassification Then
                        newGroup.ParentCategoryKeyOrName = rowGroup.ModelGroup.ParentGroup.Classification.SourceKey
                    End If
                End If

                If rowGroup.HasClassification Then
                    newGroup.CategoryKeyOrName = rowGroup.Classification.SourceKey
                End If

                ' The Guid is stored as text. XAddGroup parses it back with Application.TryGetGuid
                ' when the template is read.
                newGroup.Guid = rowGroup.Guid.ToString
                ' The group type decides how membership is written. Manual groups list member
                ' GlobalIds, rule-based groups copy their rule, and container and ungrouped groups
                ' carry no query at all.
                Select Case rowGroup.GroupType
                    Case RowGroupType.ManuallyAssigned
                        newGroup.GroupType = AddGroupGroupType.Manual
                        ' A manual group with no filtered-in rows gets no query item, so
                        ' newGroup.Item stays unset and XAddGroup stops after DefineGroup on read.
                        If rowGroup.FilteredInRows.Count > 0 Then
                            ' Membership of a manual group is stored as one property-value query:
                            ' the IFC GlobalId must equal, case-sensitively, one of the listed
                            ' strings.
                            Dim groupQueryItems = New ObjectQueryItems
                            newGroup.Item = groupQueryItems
                            groupQueryItems.Items = New Object(1) {}
                            Dim thisKeyQuery = New PropertyValueQueryItem
                            groupQueryItems.Items(0) = thisKeyQuery
                            thisKeyQuery.IdentityKeysOrNames = New IdentityKeysOrNames
                            thisKeyQuery.IdentityKeysOrNames.Items = {"IFC4:IfcRoot.GlobalId"}
                            thisKeyQuery.ValueQueryItem = New ValueQueryItem
                            Dim toStringQuery = New StringValueQueryItem
                            thisKeyQuery.ValueQueryItem.Item = toStringQuery
                            toStringQuery.Operator = StringOperator.Equal
                            toStringQuery.CaseSensitive = True
                            toStringQuery.Item = New StringValues
                            ' Only LocalFilteredInRows are listed. Rows whose GlobalId cannot be
                            ' read as a string are left out, so the list can end up shorter than
                            ' its initial capacity.
                            Dim oneRowKeyList As New List(Of String)(rowGroup.LocalFilteredInRows.Count)
                            For Each item In rowGroup.LocalFilteredInRows
                                If item.ModelRow.Helper.TryGetString("IFC4:IfcRoot.GlobalId", oneItemName) Then
                                    oneRowKeyList.Add(oneItemName)
                                End If
                            Next
                            ' For example, with three local rows of which one has no GlobalId,
                            ' Items ends up holding two strings.
                            toStringQuery.Item.Items = oneRowKeyList.ToArray
                        End If

                    ' The rule is converted according to its type. A branch keeps its AND/OR logic
                    ' and nesting through TrlAddPropertyGroupQuery, and a flat ModelRowQuery fills
                    ' the items directly. Any other rule type leaves the ObjectQueryItems with no
                    ' items.
                    Case RowGroupType.RuleBased
                        newGroup.GroupType = AddGroupGroupType.RuleBased
                        ' DirectCast requires every RuleBased group's ModelGroup to be a
                        ' RuleBasedRowGroup; any other type throws InvalidCastException here.
                        Dim rule As ModelRowQueryBase = DirectCast(rowGroup.ModelGroup, RuleBasedRowGroup).Rule
                        Dim groupQueryItems = New ObjectQueryItems
                        newGroup.Item = groupQueryItems
                        If TypeOf rule Is ModelRowQueryBranch Then
                            TrlAddPropertyGroupQuery(DirectCast(rule, ModelRowQueryBranch), groupQueryItems)
                        ElseIf TypeOf rule Is ModelRowQuery Then
                            Dim castRuleRowQuery = DirectCast(rule, ModelRowQuery)
                            ' The array is sized from the query's item count before it is filled.
                            ' TrlAddObjectQueryItems advances queryItemnr only for items it
                            ' actually writes, so skipped items leave unused slots at the end.
                            groupQueryItems.Items = New Object(castRuleRowQuery.QueryItems.Count) {}
                            Dim queryItemnr As Integer = 0
                            TrlAddObjectQueryItems(castRuleRowQuery, groupQueryItems, queryItemnr)
                        Else
                            'Unsupported type of row query
                        End If

                    ' Container and Ungrouped groups carry no membership query in the template.
                    Case RowGroupType.Container
                        newGroup.GroupType = AddGroupGroupType.Container

                    Case RowGroupType.Ungrouped
                        newGroup.GroupType = AddGroupGroupType.Ungrouped
                End Select

                'Meta data
                TrXAddMetadata(SetOrRemoveMetadataTarget.Group, SetOrRemoveMetadataAction.AddOrReplace,
                        rowGroup.Name, rowGroup.ModelGroup.Metadata, templateItems1)

                'Add Group Properties
                Dim rowViewGroupProperties = rowGroup.ModelGroup.GroupProperties
                ' Every entry of GroupProperties is visited. ContainsLocal below limits
                ' AddProperty to properties defined on this group itself, while a value is written
                ' for every property that has one.
                For Each prop In rowViewGroupProperties

                    ' Calculated properties would be skipped; this ColumnType has no Calculated kind.

                    If rowViewGroupProperties.ContainsLocal(prop.Definition.Identity.Key) Then
                        ' Group properties target the group by name with type ObjectGroup, whereas
                        ' category properties above target the category's SourceKey.
                        TrXAddProperty(rowGroup.Name, AddPropertyTargetType.ObjectGroup,
                                       prop.Definition.Identity, prop.Definition.DataType, prop.Definition.Unit(modelView.Model), prop.Definition.AggregationType, templateItems1,
                                       templateSources, templateIdentities)
                    End If

                    ' A property without a value still gets its AddProperty above, but no
                    ' SetGroupPropertyValue.
                    If prop.HasValue = False Then
                        Continue For
                    End If

                    ' One SetGroupPropertyValue is written per valued property. The group is
                    ' identified by name, plus its category key when it is classified, although
                    ' XSetGroupPropertyValue reads back only the name.
                    Dim newGroupPropertyValue = New SetGroupPropertyValue
                    templateItems1.Add(newGroupPropertyValue)
                    newGroupPropertyValue.GroupIdentity = New GroupIdentity
                    newGroupPropertyValue.GroupIdentity.Name = rowGroup.Name

                    If rowGroup.HasClassification Then
                        newGroupPropertyValue.GroupIdentity.CategoryKeyOrName = rowGroup.Classification.SourceKey
                    End If

                    ' The property is named by its identity SourceKey, the same key its
                    ' DefineIdentity and AddProperty use.
                    newGroupPropertyValue.PropertyKeyOrName = prop.Definition.Identity.SourceKey

                    Dim groupPropertyValue = prop.Value

                    newGroupPropertyValue.PropertyValue = New PropertyValue

                    ' The cell value type picks both the stored object and the ItemElementName,
                    ' which tells the serializer which choice element to write. A value of a type
                    ' not listed here leaves PropertyValue without an item.
                    If TypeOf groupPropertyValue Is CellValues.BooleanValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.BooleanValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.BoolVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.DateTimeValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.DateTimeValue).Value
                        ' Date and date-time values are written here, but XSetGroupPropertyValue
                        ' handles only BoolVal, DblVal, IntVal and StrVal, so no command comes
                        ' from these two when the template is read.
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.DTVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.DateValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.DateValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.DVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.DoubleValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.DoubleValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.DblVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.MeasureValue Then
                        ' Measures are stored as plain doubles under DblVal. The unit is not part
                        ' of the value; it appears only as the UnitSymbol on the property's
                        ' AddProperty.
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.MeasureValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.DblVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.IntegerValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.IntegerValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.IntVal

                    ElseIf TypeOf groupPropertyValue Is CellValues.StringValue Then
                        newGroupPropertyValue.PropertyValue.Item = DirectCast(groupPropertyValue, CellValues.StringValue).Value
                        newGroupPropertyValue.PropertyValue.ItemElementName = ItemChoiceType.StrVal
                    End If

                Next

            Next

            ' The list is copied into the root's Items array only now, after every helper has
            ' appended to it.
            rootTemplateItems.Items = templateItems1.ToArray

            Return templateXml

        End Function

        ''' <summary>
        ''' Appends the items that one property needs. The first time a semantic source is seen it
        ''' adds a DefineIdentitySource, and the first time the identity is seen it adds a
        ''' DefineIdentity plus its metadata; an AddProperty is added on every call. The two hash
        ''' sets belong to the caller and persist across calls, so these definitions come before the
        ''' first AddProperty that uses them and are never repeated.
        ''' </summary>
        Private Shared Sub TrXAddProperty(ByVal identityTargetKeyOrName As String, ByVal propertyTargetType As AddPropertyTargetType,
                                     ByVal PropertyIdentity As IdentityBase, ByVal propertyDataType As ColumnType, unit As UnitDefinitionBase, propertyAggregationType As DataCube.AggregationType,
                                     ByVal templateItems1 As List(Of Object), ByVal definedIdentitySource As HashSet(Of String),
                                     ByVal definedIdentity As HashSet(Of String))

            ' Only semantic identities have a source; other identities go straight to the
            ' DefineIdentity check.
            If TypeOf PropertyIdentity Is SemanticIdentity Then
                ''Add identity source if missing
                Dim propertySource = DirectCast(PropertyIdentity, SemanticIdentity).Source
                ' The key is tested and recorded before the item is written, so each SourceKey
                ' produces exactly one source item per export.
                If definedIdentitySource.Contains(propertySource.SourceKey) = False Then
                    definedIdentitySource.Add(propertySource.SourceKey)
                    Dim defineIdentitySource1 As New DefineIdentitySource
                    templateItems1.Add(defineIdentitySource1)
                    defineIdentitySource1.Key = propertySource.SourceKey
                    defineIdentitySource1.Name = propertySource.Name
                    ' SemanticLevel is mapped member by member by name; a level not listed leaves
                    ' DefinitionLevel at its default.
                    Select Case propertySource.SemanticLevel
                        Case SemanticLevel.[Global]
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.[Global]
                        Case SemanticLevel.Region
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.Region
                        Case SemanticLevel.Organization
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.Organization
                        Case SemanticLevel.Project
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.Project
                        Case SemanticLevel.User
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.User
                        Case SemanticLevel.Adhoc
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.Adhoc
                        Case SemanticLevel.Other
                            defineIdentitySource1.DefinitionLevel = DefineIdentitySourceDefinitionLevel.Other
                    End Select
                    ' The URLs are written only when present, so a missing reference leaves its
                    ' field unset.
                    If propertySource.HasDefinitionReferenceBase Then
                        defineIdentitySource1.BaseURL = propertySource.DefinitionReferenceBase.ToString
                    End If
                    If propertySource.HasSourceReference Then
                        defineIdentitySource1.DefinitionURL = propertySource.SourceReference.ToString
                    End If
                End If
            End If

            ' Identities are deduplicated by SourceKey. For a semantic identity the source item
            ' above is already in the list, so a DefineIdentity never comes before the source it
            ' names.
            If definedIdentity.Contains(PropertyIdentity.SourceKey) = False Then
                definedIdentity.Add(PropertyIdentity.SourceKey)
                Dim defineIdentity1 As New DefineIdentity
                templateItems1.Add(defineIdentity1)
                defineIdentity1.IdentityKey = PropertyIdentity.SourceKey
                defineIdentity1.Name = PropertyIdentity.Name
                defineIdentity1.Description = PropertyIdentity.Description
                If TypeOf PropertyIdentity Is SemanticIdentity Then
                    Dim semanticIdentity1 = DirectCast(PropertyIdentity, SemanticIdentity)
                    ' This links the identity to its source by the same SourceKey that the
                    ' DefineIdentitySource carries.
                    defineIdentity1.IdentitySourceKey = semanticIdentity1.Source.SourceKey
                    If semanticIdentity1.HasDefinitionReference Then
                        defineIdentity1.Reference = semanticIdentity1.DefinitionReference.ToString
                    End If
                End If
                ''Add Metadata
                TrXAddMetadata(SetOrRemoveMetadataTarget.Identity, SetOrRemoveMetadataAction.AddOrReplace,
                               PropertyIdentity.SourceKey, PropertyIdentity.Metadata, templateItems1)

            End If

            ' An AddProperty is written on every call, even when the identity was already defined,
            ' because each target needs its own property.
            Dim addProperty1 = New AddProperty
            templateItems1.Add(addProperty1)
            addProperty1.TargetKeyOrName = identityTargetKeyOrName
            addProperty1.TargetType = propertyTargetType
            addProperty1.IdentityKeyOrName = PropertyIdentity.SourceKey
            ' Each column type maps one-to-one to a template property type, except MeasureValue,
            ' whose property type comes from the unit's type. For example, a MeasureValue column
            ' with an area unit becomes AreaMeasure and carries that unit's symbol.
            Select Case propertyDataType
                Case ColumnType.[Boolean]
                    addProperty1.PropertyType = AddPropertyPropertyType.[Boolean]
                Case ColumnType.[Date]
                    addProperty1.PropertyType = AddPropertyPropertyType.[Date]
                Case ColumnType.DateTime
                    addProperty1.PropertyType = AddPropertyPropertyType.DateTime
                Case ColumnType.[Double]
                    addProperty1.PropertyType = AddPropertyPropertyType.[Double]
                Case ColumnType.[Integer]
                    addProperty1.PropertyType = AddPropertyPropertyType.[Integer]
                Case ColumnType.Logical
                    addProperty1.PropertyType = AddPropertyPropertyType.Logical
                Case ColumnType.MeasureValue
                    ' A measure column needs a unit. Its UnitType picks the measure kind, and an
                    ' unlisted type leaves PropertyType at its default while UnitSymbol is still
                    ' written.
                    Select Case unit.UnitType
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Count
                            addProperty1.PropertyType = AddPropertyPropertyType.CountMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Length
                            addProperty1.PropertyType = AddPropertyPropertyType.LengthMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Area
                            addProperty1.PropertyType = AddPropertyPropertyType.AreaMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Volume
                            addProperty1.PropertyType = AddPropertyPropertyType.VolumeMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Mass
                            addProperty1.PropertyType = AddPropertyPropertyType.MassMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Angle
                            addProperty1.PropertyType = AddPropertyPropertyType.AngleMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Temperature
                            addProperty1.PropertyType = AddPropertyPropertyType.TemperatureMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Time
                            addProperty1.PropertyType = AddPropertyPropertyType.TimeMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Power
                            addProperty1.PropertyType = AddPropertyPropertyType.PowerMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.ThermalTransmittance
                            addProperty1.PropertyType = AddPropertyPropertyType.ThermalTransmittanceMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.VolumetricFlowrate
                            addProperty1.PropertyType = AddPropertyPropertyType.VolumetricFlowrateMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Pressure
                            addProperty1.PropertyType = AddPropertyPropertyType.PressureMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.LinearVelocity
                            addProperty1.PropertyType = AddPropertyPropertyType.LinearVelocityMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.SoundPressure
                            addProperty1.PropertyType = AddPropertyPropertyType.SoundPressureMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.ElectricCurrent
                            addProperty1.PropertyType = AddPropertyPropertyType.ElectricCurrentMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Force
                            addProperty1.PropertyType = AddPropertyPropertyType.ForceMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Monetary
                            addProperty1.PropertyType = AddPropertyPropertyType.MonetaryMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.Frequency
                            addProperty1.PropertyType = AddPropertyPropertyType.FrequencyMeasure
                        Case Belritro.Simplebim.Developer.Core.Units.UnitType.ElectricVoltage
                            addProperty1.PropertyType = AddPropertyPropertyType.ElectricVoltageMeasure
                    End Select
                    addProperty1.UnitSymbol = unit.UnitSymbol

                Case ColumnType.[String]
                    addProperty1.PropertyType = AddPropertyPropertyType.[String]
                Case ColumnType.TimeOfDay
                    addProperty1.PropertyType = AddPropertyPropertyType.TimeOfDay
            End Select

            ' Only Single and List aggregation are mapped; any other value leaves the default.
            Select Case propertyAggregationType
                Case DataCube.AggregationType.[Single]
                    addProperty1.AggregationType = AddPropertyAggregationType.[Single]
                Case DataCube.AggregationType.List
                    addProperty1.AggregationType = AddPropertyAggregationType.List
            End Select

        End Sub

        ''' <summary>
        ''' Set or remove metadata
        ''' </summary>
        Private Shared Sub TrXAddMetadata(target As SetOrRemoveMetadataTarget,
                                          action As SetOrRemoveMetadataAction, itemKey As String, metadata As MetadataCollection,
                                          templateItems1 As List(Of Object))

            ' A collection that is Nothing or empty produces no item at all, so callers pass any
            ' Metadata without checking it first.
            If metadata IsNot Nothing Then
                If metadata.Count > 0 Then

                    Dim addMetadata As New SetOrRemoveMetadata
                    templateItems1.Add(addMetadata)

                    addMetadata.Target = target
                    addMetadata.Action = action
                    ' itemKey names the target object: Nothing for the model, the group name for
                    ' groups, and the identity SourceKey for identities.
                    addMetadata.KeyOrName = itemKey

                    ' The array is sized from Count before copying. addMetadataItemsIndex starts
                    ' at zero, as VB initializes Integer locals, and moves forward one slot per
                    ' source item.
                    addMetadata.Metadata = New MetadataItem(metadata.Count) {}
                    Dim addMetadataItemsIndex As Integer

                    For Each sourceMetadataItem In metadata.Items
                        Dim templateMetadataItem As New MetadataItem
                        addMetadata.Metadata(addMetadataItemsIndex) = templateMetadataItem
                        addMetadataItemsIndex = addMetadataItemsIndex + 1
                        templateMetadataItem.Key = sourceMetadataItem.Key
                        ' A key without a value is written with Value left unset.
                        If sourceMetadataItem.HasValue Then
                            templateMetadataItem.Value = sourceMetadataItem.Value
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Converts a query branch recursively. The branch's AND/OR logic goes on the
        ''' ObjectQueryItems, leaf queries are flattened into it, and each sub-branch becomes a
        ''' nested ObjectQueryItems in the next slot. For example, A AND (B OR C) gives an AND list
        ''' holding A's items followed by one nested OR list holding the items of B and C.
        ''' </summary>
        Private Shared Sub TrlAddPropertyGroupQuery(ByVal rule As ModelRowQueryBranch,
                                                  ByVal objectQueryItems1 As ObjectQueryItems)

            Dim queryItemLogic = rule.Logic
            ' Only And and Or are mapped; any other logic leaves Logic at its default.
            Select Case queryItemLogic
                Case QueryBranchLogic.[And]
                    objectQueryItems1.Logic = ObjectQueryItemsLogic.[AND]
                Case QueryBranchLogic.[Or]
                    objectQueryItems1.Logic = ObjectQueryItemsLogic.[OR]
            End Select

            objectQueryItems1.Items = New Object(rule.Items.Count) {}
            ' One index is shared by both kinds of child. Leaf queries advance it through the
            ' ByRef argument and branches advance it here, so slots fill in child order.
            Dim queryItemIndex As Integer = 0

            For Each item In rule.Items
                If TypeOf item Is ModelRowQuery Then
                    TrlAddObjectQueryItems(DirectCast(item, ModelRowQuery), objectQueryItems1, queryItemIndex)
                ElseIf TypeOf item Is ModelRowQueryBranch Then
                    ' The nested list takes its slot before the recursion, so the child keeps its
                    ' position among its siblings.
                    Dim branchQueryItem As New ObjectQueryItems
                    objectQueryItems1.Items(queryItemIndex) = branchQueryItem
                    queryItemIndex = queryItemIndex + 1
                    TrlAddPropertyGroupQuery(DirectCast(item, ModelRowQueryBranch), branchQueryItem)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Writes each item of a flat row query into objectQueryItems1, starting at queryItemIndex.
        ''' The index is ByRef so that a caller filling one array from several queries continues
        ''' where the previous call stopped. Value queries become PropertyValueQueryItems, table
        ''' identity queries become ObjectIdentityQueryItems and expression queries become
        ''' ExpressionQueryItems. Other item kinds write nothing and take no slot.
        ''' </summary>
        Private Shared Sub TrlAddObjectQueryItems(ByVal rule As ModelRowQuery,
                                                 ByVal objectQueryItems1 As ObjectQueryItems, ByRef queryItemIndex As Integer)

            For Each item In rule.QueryItems
                ' The slot is taken before the value type is checked. A value query of a kind not
                ' handled below therefore still occupies a PropertyValueQueryItem, with an empty
                ' ValueQueryItem.
                If TypeOf item Is Query.ValueQueryItem Then
                    Dim propertyIdentityQueryItem As Query.ValueQueryItem = DirectCast(item, Query.ValueQueryItem)
                    Dim newPropertyQueryItem As New PropertyValueQueryItem
                    objectQueryItems1.Items(queryItemIndex) = newPropertyQueryItem
                    queryItemIndex += 1
                    newPropertyQueryItem.IdentityKeysOrNames = New IdentityKeysOrNames
                    ' Column identities are stored by their SourceKey.
                    TrlAddIdentityKeysOrNames(propertyIdentityQueryItem.ColumnIdentities,
                                              newPropertyQueryItem.IdentityKeysOrNames)
                    newPropertyQueryItem.ValueQueryItem = New ValueQueryItem

                    If TypeOf propertyIdentityQueryItem Is Query.StringValueQueryItem Then
                        Dim castStringQueryItem = DirectCast(item, Query.StringValueQueryItem)
                        Dim convertedStringItem As New StringValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = convertedStringItem
                        ' Operators are mapped by name. An unlisted one, such as None, leaves the
                        ' template operator at its default.
                        Select Case castStringQueryItem.Operator
                            Case Query.StringOperator.Equal
                                convertedStringItem.Operator = StringOperator.Equal
                            Case Query.StringOperator.NotEqual
                                convertedStringItem.Operator = StringOperator.NotEqual
                            Case Query.StringOperator.Contains
                                convertedStringItem.Operator = StringOperator.Contains
                            Case Query.StringOperator.NotContains
                                convertedStringItem.Operator = StringOperator.NotContains
                            Case Query.StringOperator.StartsWith
                                convertedStringItem.Operator = StringOperator.StartsWith
                            Case Query.StringOperator.NotStartsWith
                                convertedStringItem.Operator = StringOperator.NotStartsWith
                            Case Query.StringOperator.EndsWith
                                convertedStringItem.Operator = StringOperator.EndsWith
                            Case Query.StringOperator.NotEndsWith
                                convertedStringItem.Operator = StringOperator.NotEndsWith
                            Case Query.StringOperator.[Like]
                                convertedStringItem.Operator = StringOperator.[Like]
                            Case Query.StringOperator.NotLike
                                convertedStringItem.Operator = StringOperator.NotLike
                            Case Query.StringOperator.Match
                                convertedStringItem.Operator = StringOperator.Match
                            Case Query.StringOperator.NotMatch
                                convertedStringItem.Operator = StringOperator.NotMatch
                            Case Else
                                'Unsupported string operator
                        End Select
                        convertedStringItem.CaseSensitive = castStringQueryItem.CaseSensitive
                        convertedStringItem.Item = New StringValues
                        ' All of the query's string values are copied, so one item can match any
                        ' of several strings.
                        convertedStringItem.Item.Items = castStringQueryItem.Values.ToArray

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.BooleanValueQueryItem Then
                        Dim castValueQueryItem = DirectCast(item, Query.BooleanValueQueryItem)
                        Dim convertedValueQueryItem As New BooleanValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = convertedValueQueryItem
                        ' XGetLogicalOperator throws for any operator outside its four. Nothing in
                        ' this call chain catches the exception, so such a rule ends the whole
                        ' export with it.
                        convertedValueQueryItem.Operator = XGetLogicalOperator(castValueQueryItem.Operator)
                        convertedValueQueryItem.Value = castValueQueryItem.Value

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.DateValueQueryItem Then
                        Dim dateQueryItem As Query.DateValueQueryItem
                        dateQueryItem = DirectCast(propertyIdentityQueryItem, Query.DateValueQueryItem)

                        Dim newDateValueQueryItem1 = New DateValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = newDateValueQueryItem1

                        ' Operators are copied by name; an unlisted one leaves the default.
                        Select Case dateQueryItem.Operator
                            Case Query.DateOperator.Exist
                                newDateValueQueryItem1.Operator = DateOperator.Exist
                            Case Query.DateOperator.NotExist
                                newDateValueQueryItem1.Operator = DateOperator.NotExist
                            Case Query.DateOperator.Equal
                                newDateValueQueryItem1.Operator = DateOperator.Equal
                            Case Query.DateOperator.NotEqual
                                newDateValueQueryItem1.Operator = DateOperator.NotEqual
                            Case Query.DateOperator.GreaterThan
                                newDateValueQueryItem1.Operator = DateOperator.GreaterThan
                            Case Query.DateOperator.GreaterThanOrEqualTo
                                newDateValueQueryItem1.Operator = DateOperator.GreaterThanOrEqualTo
                            Case Query.DateOperator.LessThan
                                newDateValueQueryItem1.Operator = DateOperator.LessThan
                            Case Query.DateOperator.LessThanOrEqualTo
                                newDateValueQueryItem1.Operator = DateOperator.LessThanOrEqualTo
                            Case Query.DateOperator.SameCalendarWeek
                                newDateValueQueryItem1.Operator = DateOperator.SameCalendarWeek
                            Case Query.DateOperator.SameCalendarMonth
                                newDateValueQueryItem1.Operator = DateOperator.SameCalendarMonth
                            Case Query.DateOperator.SameCalendarQuarter
                                newDateValueQueryItem1.Operator = DateOperator.SameCalendarQuarter
                            Case Query.DateOperator.SameCalendarYear
                                newDateValueQueryItem1.Operator = DateOperator.SameCalendarYear
                        End Select

                        ' The relative-to-today settings travel with the fixed date. Only one
                        ' fixed date is written, wrapped in a one-element array.
                        newDateValueQueryItem1.ValueToday = dateQueryItem.ValueToday
                        newDateValueQueryItem1.ValueTodayOffset = dateQueryItem.ValueTodayOffset
                        newDateValueQueryItem1.Item = New DateValues
                        newDateValueQueryItem1.Item.Items = New Date() {dateQueryItem.Value}

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.DateTimeValueQueryItem Then
                        Dim dateQueryItem As Query.DateTimeValueQueryItem
                        dateQueryItem = DirectCast(propertyIdentityQueryItem, Query.DateTimeValueQueryItem)

                        Dim newDateValueQueryItem1 = New DateTimeValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = newDateValueQueryItem1

                        Select Case dateQueryItem.Operator
                            Case Query.DateTimeOperator.Exist
                                newDateValueQueryItem1.Operator = DateTimeOperator.Exist
                            Case Query.DateTimeOperator.NotExist
                                newDateValueQueryItem1.Operator = DateTimeOperator.NotExist
                            Case Query.DateTimeOperator.Equal
                                newDateValueQueryItem1.Operator = DateTimeOperator.Equal
                            Case Query.DateTimeOperator.NotEqual
                                newDateValueQueryItem1.Operator = DateTimeOperator.NotEqual
                            Case Query.DateTimeOperator.GreaterThan
                                newDateValueQueryItem1.Operator = DateTimeOperator.GreaterThan
                            Case Query.DateTimeOperator.GreaterThanOrEqualTo
                                newDateValueQueryItem1.Operator = DateTimeOperator.GreaterThanOrEqualTo
                            Case Query.DateTimeOperator.LessThan
                                newDateValueQueryItem1.Operator = DateTimeOperator.LessThan
                            Case Query.DateTimeOperator.LessThanOrEqualTo
                                newDateValueQueryItem1.Operator = DateTimeOperator.LessThanOrEqualTo
                            Case Query.DateTimeOperator.SameCalendarWeek
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarWeek
                            Case Query.DateTimeOperator.SameCalendarMonth
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarMonth
                            Case Query.DateTimeOperator.SameCalendarQuarter
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarQuarter
                            Case Query.DateTimeOperator.SameCalendarYear
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarYear
                            Case Query.DateTimeOperator.SameCalendarDay
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarDay
                            Case Query.DateTimeOperator.SameCalendarHour
                                newDateValueQueryItem1.Operator = DateTimeOperator.SameCalendarHour
                        End Select

                        ' Unlike the date case, the date-time query copies all of its values and
                        ' four separate offsets from now.
                        newDateValueQueryItem1.ValueNow = dateQueryItem.ValueNow
                        newDateValueQueryItem1.ValueNowDayOffset = dateQueryItem.ValueNowDayOffset
                        newDateValueQueryItem1.ValueNowHourOffset = dateQueryItem.ValueNowHourOffset
                        newDateValueQueryItem1.ValueNowMinuteOffset = dateQueryItem.ValueNowMinuteOffset
                        newDateValueQueryItem1.ValueNowSecondOffset = dateQueryItem.ValueNowSecondOffset
                        newDateValueQueryItem1.Item = New DateTimeValues
                        newDateValueQueryItem1.Item.Items = dateQueryItem.Values.ToArray

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.DoubleValueQueryItem Then
                        Dim numericQueryItem As Query.DoubleValueQueryItem
                        numericQueryItem = DirectCast(propertyIdentityQueryItem, Query.DoubleValueQueryItem)
                        Dim numericValuesQueryItem1 = New DoubleValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = numericValuesQueryItem1
                        ' XGetNumericOperator throws for any operator outside its eight.
                        numericValuesQueryItem1.Operator = XGetNumericOperator(numericQueryItem.Operator)

                        ' Decimals and Tolerance are copied unchanged, and the single Value
                        ' becomes a one-element array.
                        numericValuesQueryItem1.Decimals = numericQueryItem.Decimals
                        numericValuesQueryItem1.Tolerance = numericQueryItem.Tolerance
                        numericValuesQueryItem1.Item = New DoubleValues
                        numericValuesQueryItem1.Item.Items = New Double() {numericQueryItem.Value}

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.IntegerValueQueryItem Then
                        Dim castValueQueryItem = DirectCast(item, Query.IntegerValueQueryItem)
                        Dim convertedValueQueryItem As New IntegerValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = convertedValueQueryItem
                        convertedValueQueryItem.Operator = XGetNumericOperator(castValueQueryItem.Operator)
                        convertedValueQueryItem.Item = New IntegerValues
                        convertedValueQueryItem.Item.Items = New Integer() {castValueQueryItem.Value}

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.LogicalValueQueryItem Then
                        Dim castValueQueryItem = DirectCast(item, Query.LogicalValueQueryItem)
                        Dim convertedValueQueryItem As New LogicalValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = convertedValueQueryItem
                        convertedValueQueryItem.Operator = XGetLogicalOperator(castValueQueryItem.Operator)
                        ' The three-valued logical maps false, true and unknown by name; the
                        ' template enum uses lower-case members.
                        Select Case castValueQueryItem.Value
                            Case DataCube.LogicalType.[False]
                                convertedValueQueryItem.Value = LogicalType.[false]
                            Case DataCube.LogicalType.[True]
                                convertedValueQueryItem.Value = LogicalType.[true]
                            Case DataCube.LogicalType.Unknown
                                convertedValueQueryItem.Value = LogicalType.unknown
                        End Select

                    ElseIf TypeOf propertyIdentityQueryItem Is Query.MeasureValueQueryItem Then
                        Dim castValueQueryItem = DirectCast(item, Query.MeasureValueQueryItem)
                        Dim convertedValueQueryItem As New MeasureValueQueryItem
                        newPropertyQueryItem.ValueQueryItem.Item = convertedValueQueryItem
                        convertedValueQueryItem.Operator = XGetNumericOperator(castValueQueryItem.Operator)
                        convertedValueQueryItem.Decimals = castValueQueryItem.Decimals
                        convertedValueQueryItem.Tolerance = castValueQueryItem.Tolerance
                        ' A measure query without a unit leaves the Unit text unset; otherwise
                        ' only the unit symbol is kept.
                        If castValueQueryItem.Unit IsNot Nothing Then
                            convertedValueQueryItem.Unit = castValueQueryItem.Unit.UnitSymbol
                        End If
                        convertedValueQueryItem.Item = New DoubleValues
                        convertedValueQueryItem.Item.Items = New Double() {castValueQueryItem.Value}

                    Else
                        'Nothing to do
                    End If

                ElseIf TypeOf item Is TableIdentityQueryItem Then

                    ' A table identity query becomes an identity query that lists the identities'
                    ' SourceKeys.
                    Dim castTableQueryItem As TableIdentityQueryItem = DirectCast(item, TableIdentityQueryItem)
                    Dim newIdentityQueryItem As New ObjectIdentityQueryItem
                    objectQueryItems1.Items(queryItemIndex) = newIdentityQueryItem
                    queryItemIndex = queryItemIndex + 1
                    newIdentityQueryItem.Item = New IdentityKeysOrNames
                    TrlAddIdentityKeysOrNames(castTableQueryItem.Identities, newIdentityQueryItem.Item)

                ElseIf TypeOf item Is Query.ExpressionQueryItem Then
                    Dim tableQueryExpresionQueryItem As Query.ExpressionQueryItem = DirectCast(item, Query.ExpressionQueryItem)
                    ' An expression query without an expression is dropped and takes no slot,
                    ' which leaves one more unused slot at the end of the sized array.
                    If tableQueryExpresionQueryItem.HasExpression Then
                        Dim objectExpressionQueryItem As New ExpressionQueryItem
                        objectQueryItems1.Items(queryItemIndex) = objectExpressionQueryItem
                        queryItemIndex = queryItemIndex + 1
                        objectExpressionQueryItem.Expression = tableQueryExpresionQueryItem.Expression
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Maps a query logical operator onto the template's logical operator. Equal, NotEqual,
        ''' Exist and NoExist are supported; any other value throws ArgumentOutOfRangeException with
        ''' the operator named in the message.
        ''' </summary>
        Private Shared Function XGetLogicalOperator(ByVal operator1 As Query.LogicalOperator) As LogicalOperator
            Dim logicalOperator1 As LogicalOperator

            Dim operator2 As Query.LogicalOperator
            'Workaround
            operator2 = operator1

            Select Case operator2
                Case Query.LogicalOperator.Equal
                    logicalOperator1 = LogicalOperator.Equal
                Case Query.LogicalOperator.NotEqual
                    logicalOperator1 = LogicalOperator.NotEqual
                Case Query.LogicalOperator.Exist
                    logicalOperator1 = LogicalOperator.Exist
                    Exit Select
                Case Query.LogicalOperator.NoExist
                    logicalOperator1 = LogicalOperator.NoExist
                    Exit Select
                Case Else
                    Throw New ArgumentOutOfRangeException("item", "Unsupported logical operator: " & operator1.ToString())
            End Select

            Return logicalOperator1
        End Function

        ''' <summary>
        ''' Numeric counterpart of XGetLogicalOperator, used by double, integer and measure queries.
        ''' Eight comparison and existence operators map by name, and any other value throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Private Shared Function XGetNumericOperator(ByVal operator1 As Query.NumericOperator) As NumericOperator
            Dim numericOperator1 As NumericOperator
            Dim operator2 As Query.NumericOperator
            'Workaround
            operator2 = operator1
            Select Case operator2
                Case Query.NumericOperator.Exist
                    numericOperator1 = NumericOperator.Exist
                    Exit Select
                Case Query.NumericOperator.NotExist
                    numericOperator1 = NumericOperator.NotExist
                    Exit Select
                Case Query.NumericOperator.Equal
                    numericOperator1 = NumericOperator.Equal
                    Exit Select
                Case Query.NumericOperator.NotEqual
                    numericOperator1 = NumericOperator.NotEqual
                    Exit Select
                Case Query.NumericOperator.GreaterThan
                    numericOperator1 = NumericOperator.GreaterThan
                    Exit Select
                Case Query.NumericOperator.GreaterThanOrEqualTo
                    numericOperator1 = NumericOperator.GreaterThanOrEqualTo
                    Exit Select
                Case Query.NumericOperator.LessThan
                    numericOperator1 = NumericOperator.LessThan
                    Exit Select
                Case Query.NumericOperator.LessThanOrEqualTo
                    numericOperator1 = NumericOperator.LessThanOrEqualTo
                    Exit Select
                Case Else
                    Throw New ArgumentOutOfRangeException("item", "Unsupported numeric operator: " & operator1.ToString())
            End Select
            Return numericOperator1
        End Function

        ''' <summary>
        ''' Collects the SourceKey of each identity, in enumeration order, into the target's Items.
        ''' An empty sequence gives an empty array.
        ''' </summary>
        Private Shared Sub TrlAddIdentityKeysOrNames(ByVal identities As IEnumerable(Of IdentityBase),
                                                   ByVal objectIdentity As IdentityKeysOrNames)
            Dim identitiesList As New List(Of String)
            For Each columnIdentity In identities
                identitiesList.Add(columnIdentity.SourceKey)
            Next
            objectIdentity.Items = identitiesList.ToArray
        End Sub

        ''' <summary>
        ''' Serializes the template to the given path with XmlSerializer and returns True after a
        ''' successful write. On any exception the error is reported and control reaches the end of
        ''' the function, where VB returns the default False. The Finally block closes the writer on
        ''' both paths; closing an already closed StreamWriter again does nothing.
        ''' </summary>
        Public Shared Function SaveTemplateXmlToFile(template As SimplebimTemplate, file As String) As Boolean
            Dim x As StreamWriter
            x = Nothing

            Try
                Dim s As XmlSerializer = New XmlSerializer(GetType(SimplebimTemplate))
                ' StreamWriter(path) creates the file, or overwrites it if it already exists.
                x = New StreamWriter(file)
                s.Serialize(x, template)
                x.Close()
                Return True
            Catch e As Exception
                ReportError(String.Format("Failed to write template file {0}", file), e)
            Finally
                If x IsNot Nothing Then
                    x.Close()
                End If
                x = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Reads the whole file only to return its name and key. An unreadable or invalid file
        ''' gives Nothing, after ReadTemplateXmlFile has reported the error. The file path is passed
        ''' for both TemplateInfo constructor arguments.
        ''' </summary>
        Public Shared Function GetTemplateInfoFromXmlFile(file As String) As TemplateInfo

            Dim templateXml As SimplebimTemplate = Nothing
            If ReadTemplateXmlFile(file, templateXml) = False Then
                Return Nothing
            End If
            Dim oneTeamplateInfo As New TemplateInfo(file, file)
            oneTeamplateInfo.Name = templateXml.Name
            oneTeamplateInfo.Key = templateXml.Key
            Return oneTeamplateInfo

        End Function

        ''' <summary>
        ''' Get template from XML file
        ''' </summary>
        ''' <param name="templateItemList">List of template items</param>
        ''' <param name="templateFile">XML file with template data</param>
        ''' <remarks></remarks>
        Friend Shared Sub ReadTemplateItemsFromXMLFile(templateFile As String, templateItemList As List(Of TemplateItemBase))

            ' Converted commands are appended to the caller's list, which may already hold items.
            ' If the file cannot be read, the method returns and leaves the list untouched.
            Dim templateXml As SimplebimTemplate = Nothing
            If Not ReadTemplateXmlFile(templateFile, templateXml) Then Return

            Dim xmlItems = templateXml.TemplateItems.Items
            ' This is an index loop rather than For Each because XDefineIfcPropertySetIdentity
            ' needs the current position to look ahead at later items. Items are converted
            ' strictly in file order, so the order of the commands mirrors the file.
            For i = 0 To xmlItems.Count - 1

                Dim item = xmlItems(i)

                ' Item kinds that are ignored or not supported fall through without adding
                ' anything and without a warning.
                If TypeOf item Is TemplateItems Then
                    'Ignore, no work to do
                ElseIf TypeOf item Is TemplateItemFilter Then
                    'Ignore, no work to do
                ElseIf TypeOf item Is DefineIdentitySource Then
                    XDefineIdentitySource(DirectCast(item, DefineIdentitySource), templateItemList)

                ElseIf TypeOf item Is DefineIdentity Then
                    XDefineCustomIdentity(DirectCast(item, DefineIdentity), templateItemList)

                ElseIf TypeOf item Is DefineIfcPropertySetPropertyType Then
                    ' It receives the whole item array and the current index, so it can search the
                    ' following AddProperty items when the identity key or the property type is
                    ' left as auto.
                    XDefineIfcPropertySetIdentity(DirectCast(item, DefineIfcPropertySetPropertyType), xmlItems, i, templateItemList)

                ElseIf TypeOf item Is DefineIfcQuantitySetPropertyType Then
                    'Not supported

                ElseIf TypeOf item Is SetOrRemoveMetadata Then
                    XSetOrRemoveMetadata(DirectCast(item, SetOrRemoveMetadata), templateItemList)

                ElseIf TypeOf item Is AddProperty Then
                    XAddProperty(DirectCast(item, AddProperty), templateItemList)

                ElseIf TypeOf item Is AddOrRemoveIdentity Then
                    'Not supported

                ElseIf TypeOf item Is AddGroupCategory Then
                    XAddGroupCategory(DirectCast(item, AddGroupCategory), templateItemList)

                ElseIf TypeOf item Is AddGroup Then
                    XAddGroup(DirectCast(item, AddGroup), templateItemList)

                ElseIf TypeOf item Is AssignGroupToCategory Then
                    'Not supported

                ElseIf TypeOf item Is ApplyEnrichmentTable Then
                    XApplyEnrichmentTable(DirectCast(item, ApplyEnrichmentTable), templateItemList)

                ElseIf TypeOf item Is SetGroupPropertyValue Then
                    XSetGroupPropertyValue(DirectCast(item, SetGroupPropertyValue), templateItemList)

                ElseIf TypeOf item Is RequireObjects Then
                    XRequireObjects(DirectCast(item, RequireObjects), templateItemList)

                ElseIf TypeOf item Is RequireProperty Then
                    XRequireProperty(DirectCast(item, RequireProperty), templateItemList)

                ElseIf TypeOf item Is RequireStringPropertyValues Then
                    XRequireStringValues(DirectCast(item, RequireStringPropertyValues), templateItemList)

                End If
            Next i

        End Sub

        ''' <summary>
        ''' Deserializes the file into templateXml. On success the reader is closed and True is
        ''' returned. On any failure, including a missing file or invalid XML, the reader is closed
        ''' if it was opened, the error is reported and False is returned, with templateXml left as
        ''' the caller set it.
        ''' </summary>
        Private Shared Function ReadTemplateXmlFile(templateFile As String, ByRef templateXml As SimplebimTemplate) As Boolean
            Dim s As XmlSerializer
            Dim x As StreamReader = Nothing

            Try
                s = New XmlSerializer(GetType(SimplebimTemplate))
                x = New StreamReader(templateFile)
                templateXml = CType(s.Deserialize(x), SimplebimTemplate)
                x.Close()
                Return True
            Catch ex As Exception
                If x IsNot Nothing Then
                    x.Close()
                End If
                s = Nothing
                ReportError(String.Format("Failed to read template XML file {0}: ", templateFile), ex)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Creates one AddIdentitySourceToCube per DefineIdentitySource. The definition level enum
        ''' is passed as its name; for example, Project becomes the text Project.
        ''' </summary>
        Private Shared Sub XDefineIdentitySource(ByVal medelIdentitySource As DefineIdentitySource, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim identitySource As TemplateItemBase
            identitySource = New AddIdentitySourceToCube(medelIdentitySource.Key, medelIdentitySource.Name,
                                                          medelIdentitySource.DefinitionLevel.ToString,
                                                          medelIdentitySource.DefinitionURL, medelIdentitySource.BaseURL)

            templateItems1.Add(identitySource)
        End Sub

        ''' <summary>
        ''' Flattens the identity's metadata into strings before creating AddCustomIdentityToCube. A
        ''' key with a non-blank value becomes key=value, and a key whose value is blank or missing
        ''' stays bare. For example, key Unit with value mm gives Unit=mm, while key Unit with a
        ''' value of spaces gives Unit. Missing metadata gives an empty list.
        ''' </summary>
        Private Shared Sub XDefineCustomIdentity(ByVal defineCustomIdentity As DefineIdentity, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim meta As New List(Of String)
            If defineCustomIdentity.Metadata IsNot Nothing Then
                For Each identityMetadataItem In defineCustomIdentity.Metadata
                    Dim key As String = identityMetadataItem.Key
                    If Not String.IsNullOrWhiteSpace(identityMetadataItem.Value) Then
                        key = String.Format("{0}={1}", key, identityMetadataItem.Value)
                    End If
                    meta.Add(key)
                Next
            End If

            Dim identity As New AddCustomIdentityToCube(defineCustomIdentity.IdentitySourceKey, defineCustomIdentity.IdentityKey,
                                                        defineCustomIdentity.Name, defineCustomIdentity.Description, defineCustomIdentity.Reference, meta)

            templateItems1.Add(identity)
        End Sub

        ''' <summary>
        ''' Builds an AddPropertySetIdentityToCube and fills in the values the file leaves out or
        ''' marks as auto. The IFC property name falls back to the identity name. The identity key
        ''' is derived from the set name, property name and IFC type; when the type is not given, it
        ''' is first worked out from the next matching AddProperty in the file.
        ''' </summary>
        Private Shared Sub XDefineIfcPropertySetIdentity(ByVal ifcPropertySet As DefineIfcPropertySetPropertyType, xmlItems() As Object,
                                                         itemIndex As Integer, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim identitySourceKey As String
            Dim identityKey As String
            Dim name As String
            Dim description As String
            Dim reference As String
            Dim ifcPropertySetName As String
            Dim ifcPropertyName As String
            Dim ifcPropertyType As String

            identitySourceKey = ifcPropertySet.IdentitySourceKey
            identityKey = ifcPropertySet.IdentityKey
            name = ifcPropertySet.Name
            description = ifcPropertySet.Description
            reference = ifcPropertySet.Reference
            ifcPropertySetName = ifcPropertySet.PropertySetName
            ifcPropertyName = ifcPropertySet.PropertyName

            ' A blank value, or auto in any letter case, makes the IFC property name equal the
            ' identity Name. For example, PropertyName auto with Name FireRating gives
            ' ifcPropertyName FireRating.
            If String.IsNullOrWhiteSpace(ifcPropertyName) OrElse
                ifcPropertyName.Equals("auto", StringComparison.OrdinalIgnoreCase) Then
                ifcPropertyName = name
            End If

            ' IfcTypeSpecified is the serializer's flag telling whether the optional IfcType was
            ' present. Without it the type stays empty here and may be filled from a later
            ' AddProperty below.
            If ifcPropertySet.IfcTypeSpecified Then
                ifcPropertyType = ifcPropertySet.IfcType.ToString
            Else
                ifcPropertyType = String.Empty
            End If

            ' An empty or auto key is derived here; any other text is used as the key unchanged.
            If String.IsNullOrEmpty(identityKey) OrElse identityKey.Equals("auto", StringComparison.OrdinalIgnoreCase) Then

                If Not String.IsNullOrWhiteSpace(ifcPropertyType) Then
                    'All information required are defined to define a name from the information available
                    identityKey = IFC4.Identities.GetFlatPropertySingleValueIdentityKey(ifcPropertySetName, ifcPropertyName, ifcPropertyType)
                Else
                    ''Property type is "auto"
                    ''Try to find the next defined Property in the template
                    ''If found then consider the column type in that Property to find the current property type
                    ''Otherwise assign a random key to the identity

                    Dim propertyType As String = Nothing
                    Dim nextAddProperty As AddProperty

                    ' The search starts after the current item and stops at the first AddProperty
                    ' whose IdentityKeyOrName equals this identity's Name, ignoring case; earlier
                    ' items are never considered. For example, with items [define X, add Y, add
                    ' X], the type is taken from the third item.
                    If (itemIndex < xmlItems.Count - 1) Then
                        For nextIndex As Integer = itemIndex + 1 To xmlItems.Count - 1
                            Dim templateItem As Object = xmlItems(nextIndex)
                            'Check for next AddProperty definition
                            If TypeOf templateItem Is AddProperty Then
                                nextAddProperty = CType(templateItem, AddProperty)
                                If nextAddProperty.IdentityKeyOrName.Equals(name, StringComparison.OrdinalIgnoreCase) Then
                                    propertyType = nextAddProperty.PropertyType.ToString
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' When no matching AddProperty is found, the key becomes a fresh random Guid
                    ' string and ifcPropertyType stays empty. Reading the same file twice
                    ' therefore gives different keys.
                    If propertyType Is Nothing Then
                        ''Missing Property definition
                        identityKey = Guid.NewGuid.ToString
                    Else
                        ' The property type name is first read as a column type. A name that
                        ' yields Unknown is read instead as a unit type and turned into an IFC
                        ' measure class; otherwise the column type is turned into an IFC type
                        ' name. Either way, the derived type also replaces the empty
                        ' ifcPropertyType passed on below.
                        Dim propertyColumnType = TemplateEngine.ParseColumnType(propertyType)

                        If propertyColumnType = ColumnType.Unknown Then
                            ' Get the unit type for the property
                            ifcPropertyType = TemplateEngine.GetIfcClassFromUnitType(TemplateEngine.GetUnitTypeFromString(propertyType))
                        Else
                            'Get column type
                            ifcPropertyType = TemplateEngine.ColumnTypeToIfcTypeName(propertyColumnType)
                        End If

                        'All information required are defined to define a name from the information available
                        identityKey = IFC4.Identities.GetFlatPropertySingleValueIdentityKey(ifcPropertySetName, ifcPropertyName, ifcPropertyType)

                    End If

                End If

            End If

            Dim definePropertySetPropertyIdentity As New AddPropertySetIdentityToCube(identitySourceKey, identityKey,
                                                                      name, description, reference,
                                                                      ifcPropertySetName, ifcPropertyName, ifcPropertyType)

            ' The warnings are raised after the item is built and do not stop it from being added.
            If String.IsNullOrEmpty(name) Then
                ReportWarning("Missing Name")
            End If

            If String.IsNullOrEmpty(ifcPropertySetName) Then
                ReportWarning("Missing Property Set Name")
            End If

            templateItems1.Add(definePropertySetPropertyIdentity)

        End Sub

        ''' <summary>
        ''' Each AddProperty becomes an AddColumnToTable. The property and aggregation types are
        ''' passed as their enum names, and the unit symbol is passed as given, which may be unset
        ''' for non-measure types.
        ''' </summary>
        Private Shared Sub XAddProperty(ByVal propertyItem As AddProperty, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim addPropertyItem As TemplateItemBase
            addPropertyItem = New AddColumnToTable(propertyItem.TargetKeyOrName, propertyItem.IdentityKeyOrName,
                                                    propertyItem.PropertyType.ToString, propertyItem.AggregationType.ToString,
                                                    propertyItem.UnitSymbol)

            templateItems1.Add(addPropertyItem)
        End Sub

        ''' <summary>
        ''' Builds one Enrichment command from an ApplyEnrichmentTable: a single match column
        ''' holding the keys to match, followed by one column per value column in file order. Cell
        ''' values go through the five-argument CellValue constructor, whose positions are string,
        ''' boolean, integer, double and date. Each value fills one position and leaves the other
        ''' four Nothing.
        ''' </summary>
        Private Shared Sub XApplyEnrichmentTable(ByVal applyEnrichmentTable1 As ApplyEnrichmentTable, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim enrichmentOperatorCommand1 As String
            Dim enrichmentCommand As TemplateItemBase
            Dim enrichmentTargetKey As String
            ' Group targets are addressed by the fixed text [GROUP] instead of a name; every other
            ' target type uses TargetKeyOrName.
            If applyEnrichmentTable1.TargetType = ApplyEnrichmentTableTargetType.ObjectGroup Then
                enrichmentTargetKey = "[GROUP]"
            Else
                enrichmentTargetKey = applyEnrichmentTable1.TargetKeyOrName
            End If

            Dim enrichmentItem As New Enrichment(enrichmentTargetKey)

            ' Case sensitivity is carried in the letter case of the command text. For an operator
            ' whose text is Equal, this gives Match=Equal when case-sensitive and match=equal when
            ' not.
            enrichmentOperatorCommand1 = String.Format("Match={0}", applyEnrichmentTable1.EnrichmentMatchColumn.MatchOperator)

            If Not applyEnrichmentTable1.EnrichmentMatchColumn.MatchCaseSensitive Then
                enrichmentOperatorCommand1 = enrichmentOperatorCommand1.ToLower
            End If

            Dim matchColumn As New EnrichmentColumn(applyEnrichmentTable1.EnrichmentMatchColumn.IdentityKeyOrName, enrichmentOperatorCommand1)

            Dim enrichmentValueColumn1 As EnrichmentColumn
            Dim measureItem As MeasureValues
            Dim enrichmentCellValue As TemplateItem.CellValue

            ' Match values are always passed in the string position, whatever the type of the
            ' match column.
            For Each enrichmentMatchValue In applyEnrichmentTable1.EnrichmentMatchColumn.Item.Items
                enrichmentCellValue = New TemplateItem.CellValue(enrichmentMatchValue, Nothing, Nothing, Nothing, Nothing)
                matchColumn.ColumnValues.Add(enrichmentCellValue)
            Next
            enrichmentItem.Columns.Add(matchColumn)
            For Each enrichmentValueColumn In applyEnrichmentTable1.EnrichmentValueColumns

                ' Info columns and Set columns differ only in this command word.
                If enrichmentValueColumn.IsInfoColumn Then
                    enrichmentOperatorCommand1 = "Info"
                Else
                    enrichmentOperatorCommand1 = "Set"
                End If

                enrichmentValueColumn1 = New EnrichmentColumn(enrichmentValueColumn.IdentityKeyOrName, enrichmentOperatorCommand1)

                ' A value column whose Item is none of the types below is still added to the
                ' enrichment, with no values.
                If TypeOf enrichmentValueColumn.Item Is StringValues Then
                    For Each stringItem In DirectCast(enrichmentValueColumn.Item, StringValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(stringItem, Nothing, Nothing, Nothing, Nothing)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                ElseIf TypeOf enrichmentValueColumn.Item Is BooleanValues Then
                    For Each booleanItem In DirectCast(enrichmentValueColumn.Item, BooleanValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, booleanItem, Nothing, Nothing, Nothing)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next

                ElseIf TypeOf enrichmentValueColumn.Item Is MeasureValues Then

                    measureItem = DirectCast(enrichmentValueColumn.Item, MeasureValues)

                    ' OtherMeasure and MonetaryMeasure keep the file's symbol in a dedicated unit
                    ' type. Any other unit type is looked up by its symbol through UnitUtility.
                    If measureItem.UnitType = MeasureValuesUnitType.OtherMeasure Then
                        enrichmentValueColumn1.ColumnUnit = New OtherUnit(measureItem.UnitSymbol)
                    ElseIf measureItem.UnitType = MeasureValuesUnitType.MonetaryMeasure Then
                        enrichmentValueColumn1.ColumnUnit = New MonetaryUnit(measureItem.UnitSymbol)
                    Else
                        enrichmentValueColumn1.ColumnUnit = Belritro.Simplebim.Developer.Core.Application.UnitUtility.GetUnitDefinition(DirectCast(enrichmentValueColumn.Item, MeasureValues).UnitSymbol)
                    End If

                    ' Measure numbers and plain doubles share the double position; the unit is set
                    ' on the column, not on each cell.
                    For Each measureNumberItem As Double In DirectCast(enrichmentValueColumn.Item, MeasureValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, Nothing, measureNumberItem, Nothing)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next

                ElseIf TypeOf enrichmentValueColumn.Item Is DoubleValues Then
                    For Each doubleItem As Double In DirectCast(enrichmentValueColumn.Item, DoubleValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, Nothing, doubleItem, Nothing)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                ElseIf TypeOf enrichmentValueColumn.Item Is IntegerValues Then
                    For Each integerItem In DirectCast(enrichmentValueColumn.Item, IntegerValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, integerItem, Nothing, Nothing)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                ElseIf TypeOf enrichmentValueColumn.Item Is DateValues Then
                    ' Date, date-time and time-of-day values all go to the fifth, date position.
                    For Each dateItem In DirectCast(enrichmentValueColumn.Item, DateValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, Nothing, Nothing, dateItem)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                ElseIf TypeOf enrichmentValueColumn.Item Is DateTimeValues Then
                    For Each dateItem In DirectCast(enrichmentValueColumn.Item, DateTimeValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, Nothing, Nothing, dateItem)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                ElseIf TypeOf enrichmentValueColumn.Item Is TimeOfDayValues Then
                    For Each dateItem In DirectCast(enrichmentValueColumn.Item, TimeOfDayValues).Items
                        enrichmentCellValue = New TemplateItem.CellValue(Nothing, Nothing, Nothing, Nothing, dateItem)
                        enrichmentValueColumn1.ColumnValues.Add(enrichmentCellValue)
                    Next
                End If
                enrichmentItem.Columns.Add(enrichmentValueColumn1)
            Next
            enrichmentCommand = enrichmentItem
            templateItems1.Add(enrichmentCommand)
        End Sub

        ''' <summary>
        ''' Copies the key, name and parent key or name straight into the engine's AddGroupCategory.
        ''' The parent is set in the file only for categories that have one.
        ''' </summary>
        Private Shared Sub XAddGroupCategory(ByVal addGroupCategory1 As AddGroupCategory, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim groupCategoryItem As TemplateItemBase
            groupCategoryItem = New TemplateItem.AddGroupCategory(addGroupCategory1.Key, addGroupCategory1.Name, addGroupCategory1.ParentKeyOrName)

            templateItems1.Add(groupCategoryItem)

        End Sub

        ''' <summary>
        ''' Adds a DefineGroup first and then attaches the membership query, if the group has one.
        ''' The group type is passed by enum name and the Guid text is parsed with
        ''' Application.TryGetGuid. A group with no query item, such as a container group written by
        ''' GetTemplateXmlFromModelView, ends after DefineGroup.
        ''' </summary>
        Private Shared Sub XAddGroup(ByVal addGroup1 As AddGroup, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim queryItems1 As ObjectQueryItems
            Dim queryItems2 As TemplateItem.ObjectQueryItems

            Dim guidValue As Guid
            Application.TryGetGuid(addGroup1.Guid, guidValue)

            Dim defineGroup1 As New DefineGroup(addGroup1.Name, addGroup1.GroupType.ToString, addGroup1.IsTemporary,
                                                addGroup1.ParentName, addGroup1.ParentCategoryKeyOrName, addGroup1.CategoryKeyOrName, guidValue)
            templateItems1.Add(defineGroup1)
            queryItems1 = addGroup1.Item
            If addGroup1.Item Is Nothing Then
                Exit Sub
            End If
            ' The top-level logic is passed as its enum name, and XAddGroupObjects fills in the
            ' rest recursively.
            queryItems2 = New TemplateItem.ObjectQueryItems(queryItems1.Logic.ToString)
            defineGroup1.Item = queryItems2
            XAddGroupObjects(queryItems1, queryItems2)

        End Sub

        ''' <summary>
        ''' Copies a query tree into the engine's form. Only string property-value queries, identity
        ''' queries and nested lists are converted; other value kinds and expression items are
        ''' passed over. For example, a rule-based group written with a GlobalId string test and a
        ''' numeric test keeps only the string test when read.
        ''' </summary>
        Private Shared Sub XAddGroupObjects(ByVal group As ObjectQueryItems,
                                           ByVal templateGroup As TemplateItem.ObjectQueryItems)

            Dim propertystringValueQueryItem As StringValueQueryItem

            Dim templatestringValueQueryItem As TemplateItem.StringValueQueryItem

            ' Unused slots left in the array by the writer hold Nothing, and TypeOf on Nothing is
            ' False, so they fall through every branch.
            For Each queryItem In group.Items
                If TypeOf queryItem Is PropertyValueQueryItem Then

                    Dim queryPropertyItem As PropertyValueQueryItem = DirectCast(queryItem, PropertyValueQueryItem)
                    Dim keys As New List(Of String)(queryPropertyItem.IdentityKeysOrNames.Items)
                    If TypeOf queryPropertyItem.ValueQueryItem.Item Is StringValueQueryItem Then
                        propertystringValueQueryItem = DirectCast(queryPropertyItem.ValueQueryItem.Item, StringValueQueryItem)

                        templatestringValueQueryItem = New TemplateItem.StringValueQueryItem(keys,
                                                                                    propertystringValueQueryItem.Operator.ToString,
                                                                                    propertystringValueQueryItem.CaseSensitive)

                        ' A string query with no values keeps its operator and keys but gets no
                        ' values.
                        If propertystringValueQueryItem.Item.Items IsNot Nothing Then
                            templatestringValueQueryItem.AddValues(propertystringValueQueryItem.Item.Items)
                        End If
                        templateGroup.Add(templatestringValueQueryItem)

                    Else
                        'Not a string value item
                    End If

                ElseIf TypeOf queryItem Is ObjectIdentityQueryItem Then

                    Dim queryIdentityItem As ObjectIdentityQueryItem = DirectCast(queryItem, ObjectIdentityQueryItem)
                    Dim templateIdentityItem As TemplateItem.ObjectIdentityQueryItem
                    templateIdentityItem = New TemplateItem.ObjectIdentityQueryItem(queryIdentityItem.Item.Items)
                    templateGroup.Add(templateIdentityItem)

                ElseIf TypeOf queryItem Is ObjectQueryItems Then
                    Dim queryNestedItems As ObjectQueryItems = DirectCast(queryItem, ObjectQueryItems)
                    ' Nested lists recurse with their own logic, so AND/OR nesting is kept to any
                    ' depth.
                    Dim templateNestedItems As New TemplateItem.ObjectQueryItems(queryNestedItems.Logic.ToString)
                    templateGroup.Add(templateNestedItems)
                    XAddGroupObjects(queryNestedItems, templateNestedItems)

                End If
            Next
        End Sub

        ''' <summary>
        ''' Expands one SetOrRemoveMetadata into one SetOrRemoveMetadataItem per metadata entry, all
        ''' sharing the mapped action, target and KeyOrName. For example, a group with three
        ''' metadata keys yields three items that name that group.
        ''' </summary>
        Private Shared Sub XSetOrRemoveMetadata(metadata As SetOrRemoveMetadata, templateItems1 As List(Of TemplateItemBase))

            Dim templateMetadataItem As SetOrRemoveMetadataItem
            Dim action1 As TemplateItemAction
            Dim target1 As MetadataTarget

            ' Action and target are mapped by name; an unlisted value leaves the local at its
            ' default.
            Select Case metadata.Action
                Case SetOrRemoveMetadataAction.AddOrReplace
                    action1 = TemplateItemAction.AddOrReplace
                Case SetOrRemoveMetadataAction.AddIfMissing
                    action1 = TemplateItemAction.AddIfMissing
                Case SetOrRemoveMetadataAction.Remove
                    action1 = TemplateItemAction.Remove
            End Select
            Select Case metadata.Target
                Case SetOrRemoveMetadataTarget.Cube
                    target1 = MetadataTarget.Cube
                Case SetOrRemoveMetadataTarget.Model
                    target1 = MetadataTarget.Model
                Case SetOrRemoveMetadataTarget.ModelView
                    target1 = MetadataTarget.ModelView
                Case SetOrRemoveMetadataTarget.Identity
                    target1 = MetadataTarget.Identity
                Case SetOrRemoveMetadataTarget.Classification
                    target1 = MetadataTarget.Classification
                Case SetOrRemoveMetadataTarget.Group
                    target1 = MetadataTarget.Group
            End Select

            For Each xmlMetadataItem In metadata.Metadata
                templateMetadataItem = New SetOrRemoveMetadataItem(action1, target1, metadata.KeyOrName, xmlMetadataItem.Key, xmlMetadataItem.Value)
                templateItems1.Add(templateMetadataItem)
            Next
        End Sub

        ''' <summary>
        ''' Turns a stored group property value into a SetCellValuesBasedOnStringValues aimed at the
        ''' group by name. One of the four value locals is set according to the choice element name.
        ''' BoolVal, DblVal, IntVal and StrVal are handled; any other element, such as DTVal or
        ''' DVal, leaves all four unset, so no command is added. A missing PropertyValue or Item
        ''' also adds nothing.
        ''' </summary>
        Private Shared Sub XSetGroupPropertyValue(ByVal groupPropertyValue1 As SetGroupPropertyValue, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim setCellValueFromString1 As SetCellValuesBasedOnStringValues
            Dim objectName1 As String
            Dim propertyName As String
            Dim stringValue As String = Nothing
            Dim booleanValue As Boolean? = Nothing
            Dim integerValue As Integer? = Nothing
            Dim doubleValue As Double? = Nothing

            If groupPropertyValue1.PropertyValue IsNot Nothing Then
                If groupPropertyValue1.PropertyValue.Item IsNot Nothing Then
                    objectName1 = groupPropertyValue1.GroupIdentity.Name
                    propertyName = groupPropertyValue1.PropertyKeyOrName

                    Select Case groupPropertyValue1.PropertyValue.ItemElementName
                        Case ItemChoiceType.BoolVal
                            ' DirectCast unboxes the serializer's object to the type that the
                            ' element name promises.
                            booleanValue = DirectCast(groupPropertyValue1.PropertyValue.Item, Boolean)

                        Case ItemChoiceType.DblVal
                            doubleValue = DirectCast(groupPropertyValue1.PropertyValue.Item, Double)

                        Case ItemChoiceType.IntVal
                            integerValue = DirectCast(groupPropertyValue1.PropertyValue.Item, Integer)

                        Case ItemChoiceType.StrVal
                            stringValue = DirectCast(groupPropertyValue1.PropertyValue.Item, String)

                    End Select

                    ' A command is added for any string, boolean, integer or double value read
                    ' above.
                    If stringValue IsNot Nothing OrElse booleanValue.HasValue OrElse
                        integerValue.HasValue OrElse doubleValue.HasValue Then
                        ' Only the group name and the property address the cell; the category in
                        ' GroupIdentity is not passed on.
                        setCellValueFromString1 = New SetCellValuesBasedOnStringValues(SetCellValueTarget.Group,
                                                                                     objectName1, Nothing, Nothing, Nothing,
                                                                                     Nothing, BeforeOrAfter.After, propertyName,
                                                                                     stringValue, booleanValue, integerValue,
                                                                                     doubleValue)

                        templateItems1.Add(setCellValueFromString1)
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Maps the object requirement by name onto a RequireTableView for the target table. An
        ''' unlisted requirement leaves the local at its default.
        ''' </summary>
        Private Shared Sub XRequireObjects(ByVal requireObjects1 As RequireObjects, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim requireTableViewItem As RequireTableView
            Dim objectsRequireType As RequireType
            Select Case requireObjects1.RequireType
                Case RequireObjectsRequireType.MustHaveObjects
                    objectsRequireType = RequireType.MustHaveObjects
                Case RequireObjectsRequireType.MustNotHaveObjects
                    objectsRequireType = RequireType.MustNotHaveObjects
                Case RequireObjectsRequireType.NoRequirement
                    objectsRequireType = RequireType.NoRequirement
            End Select

            requireTableViewItem = New RequireTableView(requireObjects1.TargetKeyOrName, objectsRequireType)

            templateItems1.Add(requireTableViewItem)

        End Sub

        ''' <summary>
        ''' Encodes the requirement as a tri-state: True for must have a value, False for must not
        ''' have a value, and Nothing for no requirement.
        ''' </summary>
        Private Shared Sub XRequireProperty(ByVal requireProperty1 As RequireProperty, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim requireColumnViewItem As RequireColumnView
            Dim columnHasValues As Boolean?
            Select Case requireProperty1.RequireType
                Case RequirePropertyRequireType.MustHaveValue
                    columnHasValues = True
                Case RequirePropertyRequireType.MustNotHaveValue
                    columnHasValues = False
                Case RequirePropertyRequireType.NoRequirement
                    columnHasValues = Nothing
            End Select

            requireColumnViewItem = New RequireColumnView(requireProperty1.TargetKeyOrName, requireProperty1.PropertyKeyOrName, columnHasValues)

            templateItems1.Add(requireColumnViewItem)

        End Sub

        ''' <summary>
        ''' Converts a string requirement into RulesForStringCellValues. Most requirements map
        ''' straight to a string operator with the file's values, but three are rewritten. Unique
        ''' uses operator None with the unique flag, Exist becomes NotEqual and NotExist becomes
        ''' Equal, each checked against an empty value list, so the file's values are ignored for
        ''' these three.
        ''' </summary>
        Private Shared Sub XRequireStringValues(ByVal requireStringValues1 As RequireStringPropertyValues, ByVal templateItems1 As List(Of TemplateItemBase))

            Dim rulesItem As RulesForStringCellValues
            Dim stringOperator1 As Query.StringOperator
            Dim isUnique As Boolean = False
            Dim expectedValues As List(Of String) = Nothing

            Select Case requireStringValues1.Operator
                Case StringRequirement.Unique
                    ' For example, Exist with values A and B still gives NotEqual against an empty
                    ' list, because expectedValues is already set when the check below runs.
                    stringOperator1 = Query.StringOperator.None
                    isUnique = True
                Case StringRequirement.Exist
                    stringOperator1 = Query.StringOperator.NotEqual
                    expectedValues = New List(Of String)
                Case StringRequirement.NotExist
                    stringOperator1 = Query.StringOperator.Equal
                    expectedValues = New List(Of String)
                Case StringRequirement.Equal
                    stringOperator1 = Query.StringOperator.Equal
                Case StringRequirement.Contains
                    stringOperator1 = Query.StringOperator.Contains
                Case StringRequirement.StartsWith
                    stringOperator1 = Query.StringOperator.StartsWith
                Case StringRequirement.EndsWith
                    stringOperator1 = Query.StringOperator.EndsWith
                Case StringRequirement.Like
                    stringOperator1 = Query.StringOperator.[Like]
                Case StringRequirement.Match
                    stringOperator1 = Query.StringOperator.Match
                Case StringRequirement.NotEqual
                    stringOperator1 = Query.StringOperator.NotEqual
                Case StringRequirement.NotContains
                    stringOperator1 = Query.StringOperator.NotContains
                Case StringRequirement.NotStartsWith
                    stringOperator1 = Query.StringOperator.NotStartsWith
                Case StringRequirement.NotEndsWith
                    stringOperator1 = Query.StringOperator.NotEndsWith
                Case StringRequirement.NotLike
                    stringOperator1 = Query.StringOperator.NotLike
                Case StringRequirement.NotMatch
                    stringOperator1 = Query.StringOperator.NotMatch
            End Select

            ' This is reached only when no list has been set yet. Missing or empty values give an
            ' empty list; otherwise the file's values are copied.
            If expectedValues Is Nothing Then
                If requireStringValues1.Item Is Nothing OrElse requireStringValues1.Item.Items.Count = 0 Then
                    expectedValues = New List(Of String)
                Else
                    expectedValues = New List(Of String)(requireStringValues1.Item.Items)
                End If
            End If

            rulesItem = New RulesForStringCellValues(requireStringValues1.TargetKeyOrName,
                                                     requireStringValues1.PropertyKeyOrName,
                                                     stringOperator1, isUnique, requireStringValues1.CaseSensitive,
                                                     requireStringValues1.AllowEmptyValues, expectedValues)

            templateItems1.Add(rulesItem)

        End Sub

    End Class
End Namespace
