' Reads IFC data through engine calls that pass instances, aggregates and strings around as Long
' handles, and turns it into data-cube content. It fills row cells from aggregate attributes, tags
' attribute columns and adds reference columns in matching tables, keeps generated GUID strings
' unique, and picks the length unit for the model's 3D reference geometry. FillRowValues reads
' _tablesByEntityId and, through IsSupportedEntity, _processedNames, so both must already hold
' entries for references to be written. InitializeReferenceGeometry writes to _model using
' _modelHandle and _generateReferenceGeometry.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units
Imports CubeImport

Namespace IfcImport
    Partial Friend Class GeometryCubeBuilder
        Implements IWithProgressReporting

        ''' <summary>
        ''' Fills one row from an aggregate attribute in two passes over the same members. The first
        ''' pass adds a value cell for each member element whose number is read. The second pass adds a
        ''' reference cell for each member instance whose type has a table. One row can therefore
        ''' get several cells under the same column key.
        ''' </summary>
        Private Sub FillRowValues(ByVal instance As Long, ByVal attributeName As String, ByVal row As DataModel.Row, ByVal valueColumn As DataModel.Columns.DoubleColumn, ByVal referenceColumn As DataModel.Columns.ReferenceColumn)
            Dim value As Double

            Dim aggregate As Long
            Dim memberCount As Long
            Dim index As Long
            Dim element As Long
            Dim memberInstance As Long
            Dim entityType As Long

            Dim table As DataModel.Table = Nothing

            ' The member count read from this aggregate bounds both passes below, so a count of
            ' zero adds no cells at all.
            sdaiGetAttrBN(instance, attributeName, sdaiAGGR, aggregate)
            memberCount = sdaiGetMemberCount(aggregate)

            For index = 0 To memberCount - 1
                ' Resetting to zero each time keeps a failed read from reusing the previous
                ' member's handle, and the zero check below then skips it.
                element = 0
                engiGetAggrElement(aggregate, index, sdaiADB, element)

                If Not element = 0 Then
                    ' A nonzero return means the member held a real; other members add no value
                    ' cell, and the third argument stores the member's type path text with the
                    ' value.
                    If sdaiGetADBValue(element, sdaiREAL, value) <> 0 Then
                        row.Cells.Add(valueColumn.Key, value, ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(element, 0)))
                    End If
                End If
            Next

            For index = 0 To memberCount - 1
                ' Reset for the same reason as in the first pass, so a member that is not an
                ' instance is skipped.
                memberInstance = 0
                engiGetAggrElement(aggregate, index, sdaiINSTANCE, memberInstance)

                If memberInstance = 0 Then
                    Continue For
                End If

                entityType = 0
                entityType = sdaiGetInstanceType(memberInstance)

                ' Members whose class name is in _processedNames get no reference cell from this
                ' pass; an instance with no class info returns False and goes on to the table
                ' lookup.
                If IsSupportedEntity(memberInstance) Then
                    Continue For
                End If

                ' The table is found by the member's entity type, not its class name, so a type
                ' without a table silently adds nothing.
                If Not _tablesByEntityId.TryGetValue(entityType, table) Then
                    Continue For
                End If

                ' The reference pairs the target table's key with the member's row key, so the
                ' member must have a row in that table for the reference to resolve.
                row.Cells.Add(referenceColumn.Key, New DataModel.CellValues.ReferenceValue(table.Key, GetRowKey(memberInstance)))
            Next
        End Sub

        ''' <summary>
        ''' Returns True only when the engine reports class info for the instance and that class
        ''' name is in _processedNames; a zero class info handle gives False.
        ''' </summary>
        Private Function IsSupportedEntity(ByVal instance As Long) As Boolean
            Dim className As String

            Dim classInfo As Long = engiGetInstanceClassInfo(instance)
            If classInfo = 0 Then

                Return False
            Else
                className = ClassificationWriter.AnsiPointerToString(classInfo)
            End If

            Return _processedNames.Contains(className)
        End Function

        ''' <summary>
        ''' For each entry of the attribute dictionary, finds every table carrying the entity's
        ''' inheritance-hierarchy classification or its entity identity. In each such table it tags
        ''' the existing attribute column with the "Property" classification and adds a list
        ''' reference column for the jump identity tagged with the "PropertySet" classification.
        ''' </summary>
        Private Sub ApplyClassifications(ByVal model As DataModel.Model)
            Dim classificationKey As Identification.ClassificationKey
            Dim identityKey As Identification.IdentityKey

            ' Kept in a field so the classification is available after this method returns.
            _entityClassification = DC.Classifications.GetClassificationIdentity("PropertySet", model)

            Dim propertyClassification As Identification.SemanticClassification = DC.Classifications.GetClassificationIdentity("Property", model)

            ' Only _attributeDictionary is iterated here; the other two dictionaries are only
            ' stored in fields.
            _attributeDictionary = IFC2x3.Tables.GetRelAttributeDictionary
            _classificationNames = IFC2x3.Tables.GetRelRelatingDictionary
            _relatedDictionary = IFC2x3.Tables.GetRelRelatedDictionary

            For Each pair As KeyValuePair(Of String, String) In _attributeDictionary
                Dim attributeName As String
                Dim entityName As String

                Dim hasClassification As Boolean
                Dim pairKey As String = pair.Key
                ' Keys are expected as "A|B", giving entity A and attribute B; a key with no bar
                ' has no parts(1), so the index throws.
                Dim parts() As String = pairKey.Split(New Char() {"|"c})
                entityName = parts(0)
                attributeName = parts(1)

                Dim jumpIdentity As Identification.SemanticIdentity = IFC2x3.Identities.GetJumpAttributeIdentity(entityName, attributeName, pair.Value, model)

                Dim hierarchyKey As String = IFC2x3.Classifications.GetInheritanceHierarchyKey(entityName)
                ' classificationKey and identityKey are declared outside the loop and keep earlier
                ' values, so the flags decide whether they are read for this pair.
                If model.Cube.Classifications.Contains(hierarchyKey) Then
                    classificationKey = model.Cube.Classifications.Item(hierarchyKey).Key
                    hasClassification = True
                Else
                    hasClassification = False
                End If

                Dim entityIdentityKey As String = IFC2x3.Identities.GetEntityIdentityKey(entityName)
                Dim hasIdentity As Boolean

                If model.Cube.Identities.Contains(entityIdentityKey) Then
                    identityKey = model.Cube.Identities.Item(entityIdentityKey).Key
                    hasIdentity = True
                Else
                    hasIdentity = False
                End If

                ' Either match is enough: a table carrying only the identity, or only the
                ' classification, still gets the columns.
                For Each table As DataModel.Table In model.Tables
                    Dim add As Boolean = False

                    If hasClassification Then
                        If table.Classifications.Contains(classificationKey) Then
                            add = True
                        End If
                    End If

                    If hasIdentity Then
                        If table.Identities.Contains(identityKey) Then
                            add = True
                        End If
                    End If

                    If add Then

                        ' if attribute really belongs to an entity from this table

                        Dim attributeKey As String = IFC2x3.Identities.GetAttributeIdentityKey(entityName, attributeName)
                        Dim attributeColumn As DataModel.ColumnBase = table.Columns.Item(attributeKey)

                        attributeColumn.Classifications.Add(propertyClassification)

                        ' A separate jump column is added to every matching table for every
                        ' dictionary entry that matches it.
                        Dim jumpColumn As DataModel.ColumnBase = table.Columns.Add(jumpIdentity, DataModel.Columns.ColumnType.Reference, AggregationType.List)
                        jumpColumn.Classifications.Add(_entityClassification)

                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' While the candidate is already registered, a new GUID is encoded and tested again. The
        ''' result is not added to the registry here, so the caller must record it to keep later
        ''' calls from returning it again.
        ''' </summary>
        Private Function MakeUniqueGuid(ByRef candidate As String, ByRef registry As GuidRegistry.GuidRegistry) As String
            If registry.Contains(candidate) Then
                Dim cr As Guid = Guid.NewGuid
                Return MakeUniqueGuid(CreateIfcGuid(cr), registry)
            Else
                Return candidate
            End If
        End Function

        ''' <summary>
        ''' Works like MakeUniqueGuid but tests dictionary keys; the Boolean values are never read.
        ''' </summary>
        Private Function MakeUniqueGuidFromSet(ByRef candidate As String, ByRef usedGuids As Dictionary(Of String, Boolean)) As String
            If usedGuids.ContainsKey(candidate) Then
                Dim cr As Guid = Guid.NewGuid
                Return MakeUniqueGuidFromSet(CreateIfcGuid(cr), usedGuids)
            Else
                Return candidate
            End If
        End Function

        ''' <summary>
        ''' Delegates the encoding of the GUID to the IFC2x3 helper.
        ''' </summary>
        Private Function CreateIfcGuid(ByRef value As Guid) As String

            Return IFC2x3.Functions.GetIfcGuid(value)

        End Function

        ''' <summary>
        ''' Scans every property-definition relation for a property whose description is
        ''' IFCUNITASSIGNMENT and whose name selects a unit. The first unit chosen creates the
        ''' reference geometry and ends the method. If the scan finishes without a choice, a warning
        ''' is reported and metre is used, so each completed run makes exactly one
        ''' AddNewReferenceGeometry3D call.
        ''' </summary>
        Private Sub InitializeReferenceGeometry()
            Dim relationIndex As Long
            Dim propertyIndex As Long
            Dim relationCount As Long
            Dim propertyCount As Long
            Dim relation As Long
            Dim relations As Long
            Dim propertyInstance As Long
            Dim propertySet As Long
            Dim properties As Long
            Dim attributeValue As Long
            Dim description As String
            Dim propertyName As String
            Dim unitName As String
            Dim upperName As String

            'First check Project Units stuff:
            relations = sdaiGetEntityExtentBN(_modelHandle, "IFCRELDEFINESBYPROPERTIES".ToUpper)
            relationCount = sdaiGetMemberCount(relations)

            relationIndex = 0
            While relationIndex < relationCount
                relation = 0

                engiGetAggrElement(relations, relationIndex, sdaiINSTANCE, relation)
                ' A zero handle jumps to the index increment, so the outer loop always advances.
                If relation = 0 Then GoTo NextInstance

                sdaiGetAttrBN(relation, "RELATINGPROPERTYDEFINITION", sdaiINSTANCE, propertySet)

                If propertySet = 0 Then GoTo NextInstance

                sdaiGetAttrBN(propertySet, "HasProperties", sdaiAGGR, properties)
                propertyCount = sdaiGetMemberCount(properties)

                propertyIndex = 0
                While propertyIndex < propertyCount
                    propertyInstance = 0
                    engiGetAggrElement(properties, propertyIndex, sdaiINSTANCE, propertyInstance)
                    If propertyInstance = 0 Then GoTo NextProperty

                    description = String.Empty
                    propertyName = String.Empty
                    unitName = String.Empty

                    ' attributeValue receives a pointer to the string; zero means no description,
                    ' so the property is skipped.
                    sdaiGetAttrBN(propertyInstance, "Description", sdaiSTRING, attributeValue)

                    If attributeValue = 0 Then GoTo NextProperty

                    description = ClassificationWriter.ReadAnsiPointer(attributeValue)
                    ' Cleared so the next string read starts from zero.
                    attributeValue = 0

                    ' Only surrounding whitespace is trimmed and the comparison is case-sensitive:
                    ' " IFCUNITASSIGNMENT " matches, "IfcUnitAssignment" does not.
                    If String.IsNullOrEmpty(description) OrElse description.TrimStart.TrimEnd <> "IFCUNITASSIGNMENT" Then GoTo NextProperty
                    'we have the relating property definition

                    sdaiGetAttrBN(propertyInstance, "NAME", sdaiSTRING, attributeValue)

                    propertyName = ClassificationWriter.ReadAnsiPointer(attributeValue)
                    attributeValue = 0

                    ' Upper-casing makes the name match case-insensitive, so "Cubic Feet" selects
                    ' the CUBIC FEET case; unlisted names fall through to the next property.
                    upperName = propertyName.ToUpper

                    Select Case upperName
                        Case ""
                            sdaiGetAttrBN(propertyInstance, "Units", sdaiSTRING, attributeValue)

                            If attributeValue = 0 Then
                                ' An empty name with no Units value stops the search with
                                ' centimetre rather than trying further properties.
                                Dim defaultUnit = New LengthUnit(DimensionalUnitName.Centimetre)

                                _model.AddNewReferenceGeometry3D(defaultUnit, _generateReferenceGeometry)
                                Exit Sub
                            End If

                            unitName = ClassificationWriter.ReadAnsiPointer(attributeValue)
                            attributeValue = 0
                            ' An empty Units string, unlike a missing one, continues the search.
                            If String.IsNullOrEmpty(unitName) Then GoTo NextProperty

                            ' For example "feet" becomes FEET and selects foot, while "meters"
                            ' reaches Case Else and gets centimetre.
                            Select Case unitName.ToUpper
                                Case "FEET"

                                    Dim feetUnit = New LengthUnit(DimensionalUnitName.Foot)

                                    _model.AddNewReferenceGeometry3D(feetUnit, _generateReferenceGeometry)

                                Case "INCHES"
                                    Dim inchesUnit = New LengthUnit(DimensionalUnitName.Inch)

                                    _model.AddNewReferenceGeometry3D(inchesUnit, _generateReferenceGeometry)

                                Case Else
                                    'per default we are just leaving the scale factor (centimeter)
                                    Dim centimeterUnit = New LengthUnit(DimensionalUnitName.Centimetre)

                                    _model.AddNewReferenceGeometry3D(centimeterUnit, _generateReferenceGeometry)
                            End Select

                            Exit Sub ' we are done

                        Case "CUBIC FEET"
                            Dim cubicFeetUnit = New LengthUnit(DimensionalUnitName.CubicFeet)
                            _model.AddNewReferenceGeometry3D(cubicFeetUnit, _generateReferenceGeometry)
                            Exit Sub

                        Case "CUBIC METER"
                            Dim cubicMeterUnit = New LengthUnit(DimensionalUnitName.CubicMeter)
                            _model.AddNewReferenceGeometry3D(cubicMeterUnit, _generateReferenceGeometry)
                            Exit Sub

                        Case "CUBIC INCHES"
                            Dim cubicInchesUnit = New LengthUnit(DimensionalUnitName.CubicInches)
                            _model.AddNewReferenceGeometry3D(cubicInchesUnit, _generateReferenceGeometry)
                            Exit Sub

                    End Select

NextProperty:
                    propertyIndex = propertyIndex + 1
                End While

NextInstance: ' end instances while
                relationIndex = relationIndex + 1
            End While

            'we found no project units -> we just use the SI Unit for length here (meter)
            Belritro.simplebim.Developer.Core.Application.ReportWarning("")
            Dim meterUnit = New LengthUnit(DimensionalUnitName.Metre)
            _model.AddNewReferenceGeometry3D(meterUnit, _generateReferenceGeometry)
        End Sub


        ''' <summary>
        ''' Each read builds a new collection of two steps.
        ''' </summary>
        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                Dim v As New ProgressStepCollection
                v.Add(New ProgressStep(""))
                v.Add(New ProgressStep(""))
                Return v
            End Get
        End Property

    End Class
End Namespace
