' Reads property data from an IFC model through the IfcEngine's SDAI-style calls and turns it into
' typed columns and cell values on data-cube rows. The entry points walk an aggregate attribute of
' an object and hand each instance onward. ProcessInstance sends an instance either to one related
' property definition or to a type object, whose columns are populated and whose own definitions
' are processed as type properties. ProcessInstanceAttributes splits a definition into single
' properties, quantities tagged with a unit kind, or whole-set handlers, and
' ProcessAttributeColumn turns one property value into a column and a cell. The identity and
' measure dictionaries are passed unchanged through every level to the helpers that fill them.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports ColumnModel
Imports IfcInterop

Namespace DataCubeInterop
    Partial Friend Class DataCubeAccessors

        ''' <summary>
        ''' Shared by every caller of the class; LoadClassification replaces it on each call, so the
        ''' most recent call decides its value.
        ''' </summary>
        Private Shared _cachedClassification As ClassificationBase

        ''' <summary>
        ''' SDAI value-type codes 1 to 11, one per kind of value the engine can return: ADB,
        ''' aggregate, binary, boolean, enumeration, instance, integer, logical, real, string and
        ''' unicode.
        ''' </summary>
        Private Const sdaiADB As Long = 1L
        Private Const sdaiAGGR As Long = 2L
        Private Const sdaiBINARY As Long = 3L
        Private Const sdaiBOOLEAN As Long = 4L
        Private Const sdaiENUM As Long = 5L
        Private Const sdaiINSTANCE As Long = 6L
        Private Const sdaiINTEGER As Long = 7L
        Private Const sdaiLOGICAL As Long = 8L
        Private Const sdaiREAL As Long = 9L
        Private Const sdaiSTRING As Long = 10L
        Private Const sdaiUNICODE As Long = 11L

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Looks up a classification by a fixed looked-up name in the model's cube and stores it in
        ''' the shared cache field, overwriting any earlier cached value.
        ''' </summary>
        Friend Shared Sub LoadClassification(ByVal model As Model)

            ' Initialize the classification category.
            _cachedClassification = DC.Classifications.GetClassification(FeatureFlags.StringLookup.GetString(5676), model.Cube)

        End Sub

        ''' <summary>
        ''' Acts only when the model has the table named by the lookup string. Inverse attributes
        ''' are added to the tables first and the inverse columns are merged second; neither step
        ''' runs when the table is absent.
        ''' </summary>
        Friend Shared Sub MergeInverseAttributes(ByVal model As Model)

            ' Add the inverse attributes to the tables and merge the inverse columns.
            If model.Tables.Contains(FeatureFlags.StringLookup.GetString(5708)) Then
                IFC4.Tables.AddInverseAttributesToTables(model)
                IFC4.Ifc2x3Merge.MergeIfc2x3InverseColumns(model)
            End If

        End Sub

        ''' <summary>
        ''' Reads an aggregate attribute of classObject and hands each non-null instance in it to
        ''' ProcessInstance with all flags and dictionaries unchanged. Each element gets its own
        ''' temporary identity list inside ProcessInstance, so duplicate identities are filtered per
        ''' element, not across the whole aggregate.
        ''' </summary>
        Friend Shared Sub ProcessAggregateElements(ByVal classObject As Long, _
                                                   ByVal itemRow As Row, _
                                                   ByVal classification As ClassificationBase, _
                                                   ByVal model As Model, _
                                                   ByVal isTypeProperty As Boolean, _
                                                   ByVal expandEnumerations As Boolean, _
                                                   ByVal useUnicode As Boolean, _
                                                   ByRef typeTablePropertySets As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                   ByRef typeTableAttributes As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                   ByRef ifcClassMeasures As Dictionary(Of String, Integer), _
                                                   ByRef ifcMeasureIdentities As Dictionary(Of String, SemanticIdentity))

            ' Get the aggregation of the object.
            Dim itemsAggregation As Long = 0
            ' sdaiGetAttrBN returns non-zero when the attribute was read; a zero result skips the
            ' whole body, so the row is left untouched.
            If IfcEngine.sdaiGetAttrBN(classObject, FeatureFlags.StringLookup.GetString(5742), IfcEngine.sdaiAGGR, itemsAggregation) <> 0 Then

                Dim classCount As Long = 0
                Dim classMember As Long = 0
                classCount = IfcEngine.sdaiGetMemberCount(itemsAggregation)

                ' Zero-based walk: with a member count of 3 the loop reads elements 0, 1 and 2,
                ' and an empty aggregate gives a count of 0, so the loop never runs.
                While classMember < classCount

                    ' Get aggregation element instance.
                    Dim classDefinition As Long = 0
                    IfcEngine.engiGetAggrElement(itemsAggregation, classMember, IfcEngine.sdaiINSTANCE, classDefinition)

                    ' An element that does not resolve to an instance leaves the handle at 0 and
                    ' is skipped, but the index still advances below.
                    If classDefinition <> 0 Then
                        ProcessInstance(classDefinition, itemRow, classification, model, isTypeProperty, expandEnumerations, useUnicode, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)
                    End If

                    classMember = classMember + 1

                End While

            End If

        End Sub

        ''' <summary>
        ''' Dispatches one instance by its class name, compared without regard to case. The first
        ''' case follows an instance attribute to a single property definition and keeps the
        ''' caller's isTypeProperty flag. The second follows an attribute to a type object, adds
        ''' that object's columns to the row, then processes each property definition in one of its
        ''' aggregates as a type property. Any other class is ignored. All definitions reached in
        ''' one call share one identity list, which is discarded at the end.
        ''' </summary>
        Private Shared Sub ProcessInstance(ByVal classDefinition As Long, _
                                           ByVal itemRow As Row, _
                                           ByVal classification As ClassificationBase, _
                                           ByVal model As Model, _
                                           ByVal isTypeProperty As Boolean, _
                                           ByVal expandEnumerations As Boolean, _
                                           ByVal useUnicode As Boolean, _
                                           ByRef typeTablePropertySets As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                           ByRef typeTableAttributes As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                           ByRef ifcClassMeasures As Dictionary(Of String, Integer), _
                                           ByRef ifcMeasureIdentities As Dictionary(Of String, SemanticIdentity))

            ' Initialize.
            Dim classDefinitionClass As Long = 0
            Dim definitionClassType As String = String.Empty

            ' Initialize the list that will temporarily hold the attribute names and the values.
            Dim identityAndValueList As New List(Of StringRecords.StringRecord)()

            classDefinitionClass = 0
            definitionClassType = String.Empty

            ' Get the object class type.
            classDefinitionClass = IfcEngine.engiGetInstanceClassInfo(classDefinition)
            ' The class-info handle is converted to its ANSI name, and that name, not the handle,
            ' drives every branch below.
            definitionClassType = IfcEngineInterop.PointerToAnsiString(classDefinitionClass)

            If definitionClassType.Equals(FeatureFlags.StringLookup.GetString(5768), StringComparison.OrdinalIgnoreCase) Then

                Dim propertyDefinition As Long = 0

                ' The attribute is read as an instance. A failed read skips this case without a
                ' message, unlike the zero-handle case below, which reports a warning.
                If IfcEngine.sdaiGetAttrBN(classDefinition, FeatureFlags.StringLookup.GetString(5822), IfcEngine.sdaiINSTANCE, propertyDefinition) <> 0 Then

                    ' The read succeeded yet gave no instance, so a warning naming the class is
                    ' reported and nothing is added to the row.
                    If propertyDefinition = 0 Then
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(FeatureFlags.StringLookup.GetString(5878), definitionClassType, FeatureFlags.StringLookup.GetString(5938)))
                    Else
                        ProcessInstanceAttributes(propertyDefinition, itemRow, classification, isTypeProperty, useUnicode, identityAndValueList, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)
                    End If

                End If

            ElseIf definitionClassType.Equals(FeatureFlags.StringLookup.GetString(5994), StringComparison.OrdinalIgnoreCase) Then

                Dim typeObject As Long = 0
                ' The class variables are cleared and reused for the type object, so from here on
                ' definitionClassType names the type object's class, not that of classDefinition.
                classDefinitionClass = 0
                definitionClassType = String.Empty

                ' If the type-object attribute cannot be read, neither the type's columns nor its
                ' type properties are added.
                If IfcEngine.sdaiGetAttrBN(classDefinition, FeatureFlags.StringLookup.GetString(6036), IfcEngine.sdaiINSTANCE, typeObject) <> 0 Then

                    classDefinitionClass = IfcEngine.engiGetInstanceClassInfo(typeObject)
                    definitionClassType = IfcEngineInterop.PointerToAnsiString(classDefinitionClass)

                    ' Add the columns of the type object.
                    PopulateColumns(itemRow, typeObject, definitionClassType, classification, model, useUnicode, identityAndValueList)

                    Dim allAttributesAggregation As Long = 0

                    ' Runs only after PopulateColumns, so the type object's own columns are added
                    ' before its property definitions are walked.
                    If IfcEngine.sdaiGetAttrBN(typeObject, FeatureFlags.StringLookup.GetString(6064), IfcEngine.sdaiAGGR, allAttributesAggregation) <> 0 Then

                        Dim aggregationEnumerationCount As Long = 0
                        Dim itemsAggregationEnumeration As Long = 0
                        aggregationEnumerationCount = IfcEngine.sdaiGetMemberCount(allAttributesAggregation)

                        While itemsAggregationEnumeration < aggregationEnumerationCount

                            Dim propertySetInstance As Long = 0
                            IfcEngine.engiGetAggrElement(allAttributesAggregation, itemsAggregationEnumeration, IfcEngine.sdaiINSTANCE, propertySetInstance)

                            If propertySetInstance <> 0 Then
                                ' isTypeProperty is forced to True here whatever the caller
                                ' passed, so everything reached through the type object is
                                ' recorded as a type property.
                                ProcessInstanceAttributes(propertySetInstance, itemRow, classification, True, useUnicode, identityAndValueList, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)
                            End If

                            itemsAggregationEnumeration = itemsAggregationEnumeration + 1

                        End While

                    End If

                End If

            End If

            ' The list is local to this call, so duplicates are suppressed only among the
            ' definitions processed within one ProcessInstance call.
            identityAndValueList.Clear()
            identityAndValueList = Nothing

        End Sub

        ''' <summary>
        ''' Like ProcessAggregateElements, but each element of the aggregate is treated directly as
        ''' a property definition and processed as a non-type property. Unlike that method, one
        ''' identity list is shared by all elements, so an identity already listed by an earlier
        ''' element is not listed again for a later one.
        ''' </summary>
        Friend Shared Sub ProcessEntityAggregate(ByVal classObject As Long, _
                                                 ByVal itemRow As Row, _
                                                 ByVal classification As ClassificationBase, _
                                                 ByVal model As Model, _
                                                 ByVal useUnicode As Boolean, _
                                                 ByRef typeTablePropertySets As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                 ByRef typeTableAttributes As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                 ByRef ifcClassMeasures As Dictionary(Of String, Integer), _
                                                 ByRef ifcMeasureIdentities As Dictionary(Of String, SemanticIdentity))

            ' Initialize the list that will temporarily hold the attribute names and the values.
            Dim identityAndValueList As New List(Of StringRecords.StringRecord)()

            Dim itemsAggregation As Long = 0

            ' A failed read of the aggregate attribute leaves the row unchanged, and an empty
            ' aggregate does the same.
            If IfcEngine.sdaiGetAttrBN(classObject, FeatureFlags.StringLookup.GetString(6098), IfcEngine.sdaiAGGR, itemsAggregation) <> 0 Then

                Dim classCount As Long = 0
                Dim classMember As Long = 0
                classCount = IfcEngine.sdaiGetMemberCount(itemsAggregation)

                While classMember < classCount

                    Dim classDefinition As Long = 0
                    IfcEngine.engiGetAggrElement(itemsAggregation, classMember, IfcEngine.sdaiINSTANCE, classDefinition)

                    If classDefinition <> 0 Then
                        ' isTypeProperty is fixed to False for every element here.
                        ProcessInstanceAttributes(classDefinition, itemRow, classification, False, useUnicode, identityAndValueList, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)
                    End If

                    classMember = classMember + 1

                End While

            End If

            identityAndValueList.Clear()
            identityAndValueList = Nothing

        End Sub

        ''' <summary>
        ''' Reads the definition's name, falling back to a fixed looked-up name when it is null or
        ''' empty, then branches on the definition's class. A property-set class walks its
        ''' properties and routes each one by kind. A quantity-set class reads each quantity's real
        ''' value and adds a measure column tagged with a unit kind. Four further classes are handed
        ''' whole to the Add*Properties helpers. Identities produced along the way are appended to
        ''' identityAndValueList without duplicates.
        ''' </summary>
        Private Shared Sub ProcessInstanceAttributes(ByVal propertySetDefinition As Long, _
                                                     ByVal itemRow As Row, _
                                                     ByVal classification As ClassificationBase, _
                                                     ByVal isTypeProperty As Boolean, _
                                                     ByVal useUnicode As Boolean, _
                                                     ByVal identityAndValueList As List(Of StringRecords.StringRecord), _
                                                     ByRef typeTablePropertySets As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                     ByRef typeTableAttributes As Dictionary(Of InstanceKeys.InstanceKey, ColumnCell), _
                                                     ByRef ifcClassMeasures As Dictionary(Of String, Integer), _
                                                     ByRef ifcMeasureIdentities As Dictionary(Of String, SemanticIdentity))

            ' Initialize.
            Dim propertySetDefinitionClassType As String
            Dim propertySetDefinitionClass As Long
            Dim model As Model
            Dim propertySetDefinitionName As String = String.Empty

            propertySetDefinitionClass = 0
            propertySetDefinitionClassType = String.Empty
            model = itemRow.Model

            ' Get the name of the property set.
            propertySetDefinitionName = IfcEngineInterop.GetNamedAttribute(propertySetDefinition, FeatureFlags.StringLookup.GetString(6132), useUnicode)
            ' The fallback keeps the set name non-empty, since it is passed on to every column,
            ' identity and quantity key built below.
            If String.IsNullOrEmpty(propertySetDefinitionName) Then
                propertySetDefinitionName = FeatureFlags.StringLookup.GetString(6144)
            End If

            propertySetDefinitionClass = 0
            propertySetDefinitionClassType = String.Empty
            propertySetDefinitionClass = IfcEngine.engiGetInstanceClassInfo(propertySetDefinition)
            propertySetDefinitionClassType = IfcEngineInterop.PointerToAnsiString(propertySetDefinitionClass)

            ' This variable is reused inside the loops for each property's or quantity's class.
            ' The outer branch has already been chosen, so that reuse does not change which branch
            ' runs.
            If propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6166), StringComparison.OrdinalIgnoreCase) Then

                Dim allAttributesAggregation As Long = 0

                ' A failed read of the properties aggregate means the set contributes nothing to
                ' the row.
                If IfcEngine.sdaiGetAttrBN(propertySetDefinition, FeatureFlags.StringLookup.GetString(6198), IfcEngine.sdaiAGGR, allAttributesAggregation) <> 0 Then

                    Dim aggregationEnumerationCount As Long = 0
                    Dim itemsAggregationEnumeration As Long = 0
                    aggregationEnumerationCount = IfcEngine.sdaiGetMemberCount(allAttributesAggregation)

                    While itemsAggregationEnumeration < aggregationEnumerationCount

                        Dim propertyInstance As Long = 0
                        Dim propertyIdentifier As StringRecords.StringRecord = Nothing

                        IfcEngine.engiGetAggrElement(allAttributesAggregation, itemsAggregationEnumeration, IfcEngine.sdaiINSTANCE, propertyInstance)

                        If propertyInstance <> 0 Then

                            propertySetDefinitionClass = 0
                            propertySetDefinitionClassType = String.Empty
                            propertySetDefinitionClass = IfcEngine.engiGetInstanceClassInfo(propertyInstance)
                            propertySetDefinitionClassType = IfcEngineInterop.PointerToAnsiString(propertySetDefinitionClass)

                            ' A single-value property gets its own column and cell, while the next
                            ' two kinds are handed to helpers together with the whole set and the
                            ' shared dictionaries.
                            If propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6228), StringComparison.OrdinalIgnoreCase) Then

                                ' Define and append the column for the property.
                                ProcessAttributeColumn(propertyInstance, itemRow, propertySetDefinitionName, isTypeProperty, useUnicode, propertyIdentifier, ifcClassMeasures, ifcMeasureIdentities)

                                ' propertyIdentifier stays unset when ProcessAttributeColumn exits
                                ' early, so an empty name marks a property that produced no
                                ' identity, and it is not listed. Contains also keeps an equal
                                ' record from being listed twice.
                                If Not String.IsNullOrEmpty(propertyIdentifier._name) AndAlso Not identityAndValueList.Contains(propertyIdentifier) Then
                                    identityAndValueList.Add(propertyIdentifier)
                                End If

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6276), StringComparison.OrdinalIgnoreCase) Then

                                CollectIdentities(propertyInstance, propertySetDefinition, itemRow, propertySetDefinitionName, isTypeProperty, useUnicode, identityAndValueList, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6316), StringComparison.OrdinalIgnoreCase) Then

                                FillRowCells(propertyInstance, propertySetDefinition, itemRow, propertySetDefinitionName, isTypeProperty, useUnicode, identityAndValueList, typeTablePropertySets, typeTableAttributes, ifcClassMeasures, ifcMeasureIdentities)

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6360), StringComparison.OrdinalIgnoreCase) Then

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6416), StringComparison.OrdinalIgnoreCase) Then

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6466), StringComparison.OrdinalIgnoreCase) Then

                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6520), StringComparison.OrdinalIgnoreCase) Then

                            End If

                        End If

                        ' Incremented outside the null check, so a zero element cannot stall the
                        ' loop.
                        itemsAggregationEnumeration = itemsAggregationEnumeration + 1

                    End While

                End If

            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6566), StringComparison.OrdinalIgnoreCase) Then

                ' Each quantity's class picks the UnitType (length, area, volume, count, mass or
                ' time) and the attribute that holds its real value. Quantities of any other class
                ' add nothing.
                Dim quantitiesAggregation As Long = 0

                If IfcEngine.sdaiGetAttrBN(propertySetDefinition, FeatureFlags.StringLookup.GetString(6606), IfcEngine.sdaiAGGR, quantitiesAggregation) <> 0 Then

                    Dim quantityCount As Long = 0
                    Dim quantityIndex As Long = 0
                    quantityCount = IfcEngine.sdaiGetMemberCount(quantitiesAggregation)

                    While quantityIndex < quantityCount

                        Dim quantityInstance As Long = 0
                        Dim quantityIdentifier As StringRecords.StringRecord = Nothing

                        IfcEngine.engiGetAggrElement(quantitiesAggregation, quantityIndex, IfcEngine.sdaiINSTANCE, quantityInstance)

                        If quantityInstance <> 0 Then

                            ' Built from the set name and the quantity handle before the class is
                            ' known, and passed to AddMeasureColumn whichever unit applies.
                            Dim quantityKey As InstanceKeys.InstanceKey = New InstanceKeys.InstanceKey(propertySetDefinitionName, quantityInstance)
                            Dim quantityValue As Double = 0

                            propertySetDefinitionClass = 0
                            propertySetDefinitionClassType = String.Empty
                            propertySetDefinitionClass = IfcEngine.engiGetInstanceClassInfo(quantityInstance)
                            propertySetDefinitionClassType = IfcEngineInterop.PointerToAnsiString(propertySetDefinitionClass)

                            If propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6630), StringComparison.OrdinalIgnoreCase) Then
                                ' The value is used only when it reads as a real. On failure no
                                ' column is added and quantityIdentifier keeps an empty name, so
                                ' nothing is listed for that quantity.
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6666), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Length, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6690), StringComparison.OrdinalIgnoreCase) Then
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6728), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Area, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6754), StringComparison.OrdinalIgnoreCase) Then
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6788), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Volume, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6810), StringComparison.OrdinalIgnoreCase) Then
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6848), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Count, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6874), StringComparison.OrdinalIgnoreCase) Then
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6912), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Mass, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6938), StringComparison.OrdinalIgnoreCase) Then
                                If IfcEngine.sdaiGetAttrBN(quantityInstance, FeatureFlags.StringLookup.GetString(6972), IfcEngine.sdaiREAL, quantityValue) <> 0 Then
                                    AddMeasureColumn(quantityInstance, quantityKey, quantityValue, itemRow.Table, itemRow, propertySetDefinitionName, UnitType.Time, isTypeProperty, model, useUnicode, quantityIdentifier, ifcMeasureIdentities)
                                End If
                            End If

                        End If

                        ' The index advances before the listing check below, which runs for every
                        ' index, including those whose element was zero.
                        quantityIndex = quantityIndex + 1

                        ' Add to the list.
                        If Not String.IsNullOrEmpty(quantityIdentifier._name) AndAlso Not identityAndValueList.Contains(quantityIdentifier) Then
                            identityAndValueList.Add(quantityIdentifier)
                        End If

                    End While

                End If

            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(6994), StringComparison.OrdinalIgnoreCase) Then

                ' These four whole-set handlers receive the definition's class name and the shared
                ' identity list, but not the measure dictionaries.
                AddCoreProperties(itemRow.Table, itemRow, propertySetDefinitionClassType, propertySetDefinition, isTypeProperty, useUnicode, model, identityAndValueList)

            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(7042), StringComparison.OrdinalIgnoreCase) Then

                AddQuantityProperties(itemRow.Table, itemRow, propertySetDefinitionClassType, propertySetDefinition, isTypeProperty, useUnicode, model, identityAndValueList)

            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(7092), StringComparison.OrdinalIgnoreCase) Then

                AddOptionalProperties(itemRow.Table, itemRow, propertySetDefinitionClassType, propertySetDefinition, isTypeProperty, useUnicode, model, identityAndValueList)

            ElseIf propertySetDefinitionClassType.Equals(FeatureFlags.StringLookup.GetString(7144), StringComparison.OrdinalIgnoreCase) Then

                AddExtraProperties(itemRow.Table, itemRow, propertySetDefinitionClassType, propertySetDefinition, isTypeProperty, useUnicode, model, identityAndValueList)

            End If

        End Sub

        ''' <summary>
        ''' Turns one single-value property into a column cell. It reads the property name and its
        ''' value as an ADB handle, decodes the value, maps it to a column type and unit through
        ''' TryMapValueType, gets or creates the property identity, fills propertyIdentifier for the
        ''' caller, and finally gets or adds the column and writes the cell. Every early exit
        ''' happens before propertyIdentifier is filled, so the caller then sees it unchanged.
        ''' </summary>
        Private Shared Sub ProcessAttributeColumn(ByVal propertyInstance As Long, _
                                                  ByVal itemRow As Row, _
                                                  ByVal propertySetName As String, _
                                                  ByVal isTypeProperty As Boolean, _
                                                  ByVal useUnicode As Boolean, _
                                                  ByRef propertyIdentifier As StringRecords.StringRecord, _
                                                  ByRef ifcClassMeasures As Dictionary(Of String, Integer), _
                                                  ByRef ifcMeasureIdentities As Dictionary(Of String, SemanticIdentity))

            Dim nominalValue As Long
            Dim propertyColumn As ColumnBase
            Dim valueUnit As UnitType
            Dim propertyValue As Object
            Dim propertyName As String
            Dim columnType As ColumnType
            Dim aggregation As AggregationType
            Dim propertyIdentity As SemanticIdentity
            Dim adbTypePath As String
            Dim valueTypeName As String

            propertyName = String.Empty
            propertyValue = Nothing

            adbTypePath = String.Empty
            valueTypeName = String.Empty

            ' Get the name of the property.
            propertyName = IfcEngineInterop.GetNamedAttribute(propertyInstance, FeatureFlags.StringLookup.GetString(7198), useUnicode)

            ' Get the value of the property.
            nominalValue = 0
            ' A failed read and a zero ADB handle both end the method, because there is no value
            ' to decode.
            If IfcEngine.sdaiGetAttrBN(propertyInstance, FeatureFlags.StringLookup.GetString(7210), IfcEngine.sdaiADB, nominalValue) = 0 OrElse nominalValue = 0 Then Exit Sub

            ' ReadInstanceValue may leave the value as Nothing, and that case also ends the method
            ' without adding a column.
            ReadInstanceValue(nominalValue, useUnicode, propertyValue)

            If propertyValue Is Nothing Then Exit Sub

            columnType = ColumnType.Unknown
            valueTypeName = FeatureFlags.StringLookup.GetString(7238)
            aggregation = AggregationType.None
            ' The ADB's type path, read as an ANSI string, is used both for the type mapping and
            ' for the identity and identifier.
            adbTypePath = IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(nominalValue, 0))

            ' A value whose type cannot be mapped produces no column, identity or identifier.
            If Not TryMapValueType(propertyValue, adbTypePath, columnType, valueTypeName, aggregation, valueUnit, False) Then Exit Sub

            ' Get the identity of the property.
            propertyIdentity = GetOrCreatePropertyIdentity(propertyInstance, itemRow.Table, propertySetName, isTypeProperty, ifcMeasureIdentities, False, propertyName, adbTypePath, valueTypeName)

            ' The record fields are filled as follows: _name is the identity's SourceKey, _type
            ' the value's text, _path the value type name, _title the ADB type path, _label the
            ' set name and _category the property name. If no identity comes back, the record
            ' stays empty and the caller skips it.
            If propertyValue IsNot Nothing AndAlso propertyIdentity IsNot Nothing Then
                propertyIdentifier._name = propertyIdentity.SourceKey
                propertyIdentifier._type = propertyValue.ToString()
                propertyIdentifier._path = valueTypeName
                propertyIdentifier._title = adbTypePath
                propertyIdentifier._label = propertySetName
                propertyIdentifier._category = propertyName
                propertyIdentifier._description = FeatureFlags.StringLookup.GetString(7256)
            End If

            ' Get the column and add the value.
            propertyColumn = GetOrAddColumn(itemRow.Table, columnType, AggregationType.Single, valueUnit, isTypeProperty, propertyIdentity)

            ' The column is requested and the cell written with Single aggregation. If no column
            ' comes back, the value is dropped, but the identifier filled above is still returned
            ' to the caller.
            If propertyColumn IsNot Nothing Then
                AddCellValue(itemRow, propertySetName, ifcClassMeasures, columnType, AggregationType.Single, propertyColumn, propertyName, propertyValue)
            End If

        End Sub

    End Class

End Namespace
