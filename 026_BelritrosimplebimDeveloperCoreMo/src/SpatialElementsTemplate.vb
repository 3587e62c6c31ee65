' Copies values that sit behind references in an IFC model onto the rows that point at them, as
' new columns on existing tables. Apply runs three passes in a fixed order: actor names and person
' ids from owner history go onto spatial elements, address fields from the spatial structure go
' onto building elements, and a second address pass runs on another table. The actor pass ends by
' copying coordinate lists from representation items. The address pass ends by building a geometry
' table from product definition shapes and by writing a placement string on local placements. Each
' pass first checks that its source table exists and does nothing when it is absent, and it adds
' its columns before walking the rows, so every cell it writes has a column key.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports DCClassifications = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications
Imports DCIdentities = Belritro.simplebim.Developer.Core.Libraries.DC.Identities
Imports MVDIdentities = Belritro.simplebim.Developer.Core.Libraries.MVD.Identities

Public Class SpatialElementsTemplate

#Region "Fields"

    Private mSpatialElementsClassification As SemanticClassification

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Uses only the view's underlying Model, so the result is the same as calling the Friend
    ''' overload with that model; the three passes run in the same order.
    ''' </summary>
    Public Sub Apply(modelView As ModelView)
        ' add Actor
        Call AddActor(modelView.Model)
        ' add address
        Call AddAddress(modelView.Model)
        ' add second address
        Call AddSecondaryAddress(modelView.Model)
    End Sub

#End Region

#Region "Implementation"

    ''' <summary>
    ''' Entry point for callers that already hold the Model; it runs the same three passes in the
    ''' same order as the public overload.
    ''' </summary>
    Friend Sub Apply(ifcModel As Model)
        Call AddActor(ifcModel)
        ' add address
        Call AddAddress(ifcModel)
        ' add second address
        Call AddSecondaryAddress(ifcModel)
    End Sub

    ''' <summary>
    ''' Walks each spatial element row along OwnerHistory, then OwningUser, then TheOrganization and
    ''' ThePerson. It writes the organization name and the person id into two new string columns,
    ''' then adds the structured representation column.
    ''' </summary>
    Private Sub AddActor(ByRef ifcModel As Model)
        Dim actorOrganizationAttributeColumn As ColumnBase = Nothing
        Dim actorPersonAttributeColumn As ColumnBase = Nothing
        ' These are reused as output targets of the TryGet calls across all rows. Each is read
        ' only after its TryGet returns True, so a value left from an earlier row is not copied by
        ' a later failed lookup.
        Dim owningUserReferenceList As ReferenceValueList = Nothing
        Dim organizationReference As ReferenceValue = Nothing
        Dim organizationNameString As StringValue = Nothing
        Dim personIdString As StringValue = Nothing

        ' Without a spatial element table the whole pass is skipped, including the structured
        ' representation step.
        If ifcModel.Tables.Contains(GetEntityIdentityKey("IfcSpatialElement")) Then

            Dim IfcSpatialElementTable As Table = ifcModel.Tables(GetEntityIdentityKey("IfcSpatialElement"))
            ' This identity keys the organization column, and the variable is then reassigned to
            ' key the person column.
            Dim spatialElementIdentity As SemanticIdentity = GetFlatActorOrganizationIdentity(AttributeIdentifiers.IfcSpatialElement.OwnerHistory, PredefinedTypeIdentifiers.IfcOwnerHistory.OwningUser, ifcModel)
            actorOrganizationAttributeColumn = IfcSpatialElementTable.Columns.Add(spatialElementIdentity, ColumnType.String)
            spatialElementIdentity = GetFlatActorPersonIdentity(AttributeIdentifiers.IfcSpatialElement.OwnerHistory, AttributeIdentifiers.IfcPersonAndOrganization.ThePerson, ifcModel)
            actorPersonAttributeColumn = IfcSpatialElementTable.Columns.Add(spatialElementIdentity, ColumnType.String)

            For Each elementRow In IfcSpatialElementTable.Rows
                ' Elements with no OwnerHistory reference list get neither cell.
                If elementRow.Helper.TryGetReferenceValueList(AttributeIdentifiers.IfcSpatialElement.OwnerHistory, owningUserReferenceList) Then
                    For Each owningUserReference In owningUserReferenceList
                        Dim OwnerHistoryRow As Row = ifcModel.Helper.GetTableRow(owningUserReference)

                        ' Only references that land in the owner history table are followed;
                        ' references to any other table are skipped.
                        If ifcModel.Tables(owningUserReference.TableKey).Identities.Contains(GetEntityIdentityKey("IfcOwnerHistory")) Then
                            Dim personAndOrganizationReference As ReferenceValue = Nothing

                            If OwnerHistoryRow.Helper.TryGetReferenceValue(AttributeIdentifiers.IfcOwnerHistory.OwningUser, personAndOrganizationReference) Then
                                Dim personAndOrganizationRow As Row = ifcModel.Helper.GetTableRow(personAndOrganizationReference)

                                If personAndOrganizationRow.Helper.TryGetReferenceValue(AttributeIdentifiers.IfcPersonAndOrganization.TheOrganization, organizationReference) Then
                                    Dim organizationRow As Row = ifcModel.Helper.GetTableRow(organizationReference)

                                    ' The organization slot is checked against two tables: an
                                    ' IfcOrganization row gives its Name to the organization
                                    ' column, and an IfcPerson row gives its Id to the person
                                    ' column.
                                    If organizationRow.Table.Identities.Contains(GetEntityIdentityKey("IfcOrganization")) Then
                                        If organizationRow.Helper.TryGetStringValue(GetFlatAttributeIdentityKey(AttributeIdentifiers.IfcOrganization.Name), organizationNameString) Then
                                            ' When an element has several owner history
                                            ' references, this runs once per reference against the
                                            ' same column key.
                                            elementRow.Cells.Add(actorOrganizationAttributeColumn.Key, organizationNameString)
                                        End If
                                    ElseIf organizationRow.Table.Identities.Contains(GetEntityIdentityKey("IfcPerson")) AndAlso organizationRow.Helper.TryGetStringValue(GetFlatAttributeIdentityKey(AttributeIdentifiers.IfcPerson.Id), personIdString) Then
                                        elementRow.Cells.Add(actorPersonAttributeColumn.Key, personIdString)
                                    End If
                                End If

                                ' The person branch runs whether or not the organization branch
                                ' found anything, so one element can get both cells.
                                Dim personReference As ReferenceValue = Nothing

                                If personAndOrganizationRow.Helper.TryGetReferenceValue(AttributeIdentifiers.IfcPersonAndOrganization.ThePerson, personReference) Then
                                    Dim personRow As Row = ifcModel.Helper.GetTableRow(personReference)

                                    ' personIdString may already hold a value from the branch
                                    ' above; it is replaced here only when this lookup succeeds.
                                    If personRow.Helper.TryGetStringValue(GetFlatAttributeIdentityKey(AttributeIdentifiers.IfcPerson.Id), personIdString) Then
                                        elementRow.Cells.Add(actorPersonAttributeColumn.Key, personIdString)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' add structured representation
            Call AddStructuredRepresentation(IfcSpatialElementTable)
        End If
    End Sub

    ''' <summary>
    ''' For each element, follows the representation references to rows of the representation entity
    ''' whose identifier matches, then follows their items and copies each item's coordinate list
    ''' into a new double list column on the element.
    ''' </summary>
    Private Sub AddStructuredRepresentation(elementTable As Table)
        Dim valuesColumn As ColumnBase = Nothing
        Dim identifier As String = Nothing
        Dim identifierIdentity As IdentityBase = Nothing
        Dim coordinatesIdentity As IdentityBase = Nothing
        Dim itemRow As Row = Nothing
        Dim representationEntityIdentity As IdentityBase = Nothing
        Dim representationsIdentity As IdentityBase = Nothing
        Dim representationRow As Row = Nothing
        Dim itemsIdentity As IdentityBase = Nothing

        ' List aggregation lets a whole coordinate list be stored in one cell.
        valuesColumn = elementTable.Columns.Add(MVDIdentities.GetIdentity("", elementTable.Model), ColumnType.Double, AggregationType.List)
        ' The identities are looked up once before the loop and reused for every row.
        representationsIdentity = elementTable.Cube.Identities("")
        representationEntityIdentity = elementTable.Cube.Identities(GetEntityIdentityKey(""))
        identifierIdentity = elementTable.Cube.Identities("")
        itemsIdentity = elementTable.Cube.Identities("")
        coordinatesIdentity = elementTable.Cube.Identities("")

        ' read individual cells of table
        For Each elementRow In elementTable.Rows
            ' currentCell is reassigned at each level of the nesting before its status is checked,
            ' so no level reads a cell from an outer level.
            Dim currentCell As Cell = elementRow.Cells(representationsIdentity.Key)

            If currentCell.Status = CellStatus.HasValue Then
                Dim representationList As ReferenceValueList = CType(currentCell.Value, ReferenceValueList)

                For Each representationReference In representationList
                    representationRow = elementTable.Model.Helper.GetTableRow(representationReference)

                    ' Referenced rows from any other table are ignored.
                    If representationRow.Table.Identities.Contains(representationEntityIdentity) Then
                        currentCell = representationRow.Cells(identifierIdentity.Key)

                        If currentCell.Status = CellStatus.HasValue Then
                            ' The cast assumes the identifier cell holds a StringValue.
                            identifier = CType(currentCell.Value, StringValue).Value

                            ' Only representations whose identifier equals the compared string are
                            ' searched for items.
                            If identifier = "" Then
                                currentCell = representationRow.Cells(itemsIdentity.Key)

                                If currentCell.Status = CellStatus.HasValue Then
                                    ' The items cell may hold a single reference or a
                                    ' reference list, and every item row is followed.
                                    Dim itemReferences As New List(Of ReferenceValue)

                                    If TypeOf currentCell.Value Is ReferenceValueList Then
                                        For Each itemReference In CType(currentCell.Value, ReferenceValueList)
                                            itemReferences.Add(itemReference)
                                        Next
                                    Else
                                        itemReferences.Add(CType(currentCell.Value, ReferenceValue))
                                    End If

                                    For Each itemReference In itemReferences
                                        itemRow = elementTable.Model.Helper.GetTableRow(itemReference)

                                        ' An item reference that does not resolve to a row is
                                        ' skipped.
                                        If itemRow IsNot Nothing Then
                                            currentCell = itemRow.Cells(coordinatesIdentity.Key)

                                            If currentCell.Status = CellStatus.HasValue Then
                                                Dim values As DoubleValueList = CType(currentCell.Value, DoubleValueList)
                                                ' With several items, this runs once per item
                                                ' against the same column key.
                                                elementRow.Cells.Add(valuesColumn.Key, values)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows each building element's SpatialStructure reference and copies address lines, postal
    ''' code, town and country into four new columns. It then builds the 3D appearance table and the
    ''' placement column; both follow-up steps run only when the building element table exists.
    ''' </summary>
    Private Sub AddAddress(ByRef ifcModel As Model)
        Dim IfcBuildingElementTable As Table = Nothing
        Dim columnAddressLines As ColumnBase = Nothing
        Dim columnAddressPostalCode As ColumnBase = Nothing
        Dim columnAddressTown As ColumnBase = Nothing
        Dim columnAddressCountry As ColumnBase = Nothing
        Dim identity As SemanticIdentity
        Dim spatialStructure As ReferenceValue = Nothing
        Dim stringList As StringValueList = Nothing
        Dim postalCodeValue As StringValue = Nothing
        Dim townValue As StringValue = Nothing
        Dim countryValue As StringValue = Nothing

        If ifcModel.Tables.Contains(GetEntityIdentityKey("IfcBuildingElement")) Then
            IfcBuildingElementTable = ifcModel.Tables(GetEntityIdentityKey("IfcBuildingElement"))
            ' add IfcAddress lines
            identity = GetFlatAddressIdentity(AttributeIdentifiers.IfcAddress.AddressLines, PredefinedTypeIdentifiers.IfcPostalAddress.AddressPostalCode, ifcModel)
            ' Address lines is a list column, because one address can carry several lines.
            columnAddressLines = IfcBuildingElementTable.Columns.Add(identity, ColumnType.String, AggregationType.List)
            ' add IfcAddress postal code
            identity = GetFlatAddressIdentity(AttributeIdentifiers.IfcAddress.PostalCode, PredefinedTypeIdentifiers.IfcLocalAddress.AddressPostalCode, ifcModel)
            columnAddressPostalCode = IfcBuildingElementTable.Columns.Add(identity, ColumnType.String)
            identity = GetFlatAddressIdentity(AttributeIdentifiers.IfcAddress.Town, PredefinedTypeIdentifiers.IfcLocalAddress.AddressPostalCode, ifcModel)
            columnAddressTown = IfcBuildingElementTable.Columns.Add(identity, ColumnType.String)
            identity = GetFlatAddressIdentity(AttributeIdentifiers.IfcAddress.Country, PredefinedTypeIdentifiers.IfcLocalAddress.AddressPostalCode, ifcModel)
            columnAddressCountry = IfcBuildingElementTable.Columns.Add(identity, ColumnType.String)

            For Each elementRow In IfcBuildingElementTable.Rows
                ' Rows without a SpatialStructure reference get no address cells.
                If elementRow.Helper.TryGetReferenceValue("SpatialStructure", spatialStructure) Then
                    Dim IfcSpatialStructureElementTableRow As Row = ifcModel.Helper.GetTableRow(spatialStructure)

                    ' Each field is looked up on its own, so a missing field does not stop the
                    ' others from being copied.
                    If IfcSpatialStructureElementTableRow.Helper.TryGetStringValueList(PredefinedTypeIdentifiers.IfcPostalAddress.AddressLines, stringList) Then
                        elementRow.Cells.Add(columnAddressLines.Key, stringList)
                    End If

                    If IfcSpatialStructureElementTableRow.Helper.TryGetStringValue(PredefinedTypeIdentifiers.IfcPostalAddress.AddressPostalCode, postalCodeValue) Then
                        elementRow.Cells.Add(columnAddressPostalCode.Key, postalCodeValue)
                    End If

                    If IfcSpatialStructureElementTableRow.Helper.TryGetStringValue(AttributeIdentifiers.IfcAddress.Town, townValue) Then
                        elementRow.Cells.Add(columnAddressTown.Key, townValue)
                    End If

                    If IfcSpatialStructureElementTableRow.Helper.TryGetStringValue("", countryValue) Then
                        elementRow.Cells.Add(columnAddressCountry.Key, countryValue)
                    End If
                End If
            Next

            ' add Appearance
            Call AddAppearance3D(ifcModel)
            ' add 3D placement
            Call Add3DPlacement(ifcModel)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new table with one row for each product definition shape that has reference
    ''' geometry. Each row keeps a reference back to its shape, merges the shape's geometry actors,
    ''' takes over the parent's 3D appearance override and receives one transferred column value.
    ''' </summary>
    Private Sub AddAppearance3D(ByRef ifcModel As Model)
        Dim referenceColumn As ColumnBase = Nothing
        Dim geometryRow As Row = Nothing
        Dim geometryTable As Table = Nothing
        Dim IfcProductDefinitionShapeTable As Table = Nothing

        ' Unlike the other passes, this lookup is not preceded by a Contains check; the Nothing
        ' check below guards it.
        IfcProductDefinitionShapeTable = ifcModel.Tables(GetEntityIdentityKey("IfcProductDefinitionShape"))

        If IfcProductDefinitionShapeTable IsNot Nothing Then
            ' A new table is added on every call.
            geometryTable = ifcModel.Tables.Add(DCIdentities.GetIdentity("", ifcModel))
            referenceColumn = geometryTable.Columns.Add(DCIdentities.GetIdentity("", ifcModel), ColumnType.Reference)

            For Each rowProductDefinitionShape As Row In IfcProductDefinitionShapeTable.Rows
                If rowProductDefinitionShape.HasReferenceGeometry Then
                    ' The row is created from the source row, and the reference cell added next
                    ' points back to that source row.
                    geometryRow = geometryTable.Rows.Add(rowProductDefinitionShape)
                    geometryRow.Cells.Add(referenceColumn.Key, rowProductDefinitionShape.Reference)
                    geometryRow.ReferenceGeometry.MergeActors(rowProductDefinitionShape.ReferenceGeometry)

                    ' AndAlso keeps Appearance3DParent from being read unless
                    ' HasAppearance3DParent is True.
                    If rowProductDefinitionShape.HasAppearance3DParent AndAlso rowProductDefinitionShape.Appearance3DParent.HasAppearance3DOverride Then
                        geometryRow.SetAppearance3DOverride(rowProductDefinitionShape.Appearance3DParent.Appearance3DOverride.Key)
                    End If

                    ' Copies a single column value from the shape row to its geometry row.
                    FlattenHelper.TransferValue(IfcProductDefinitionShapeTable, IfcProductDefinitionShapeTable.Columns(GetFlatAttributeIdentityKey("")), rowProductDefinitionShape, geometryTable, geometryRow)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each local placement row, follows two reference hops to a relative placement. It reads
    ''' the location's three coordinates in the model's length unit and turns the reference
    ''' direction into an angle in the XY plane, then stores all of them as one string cell.
    ''' </summary>
    Private Sub Add3DPlacement(ifcModel As Model)
        Dim placementColumn As ColumnBase = Nothing
        Dim placementIdentity As IdentityBase = Nothing
        Dim value As String = Nothing
        Dim classificationIdentity As ClassificationBase = Nothing
        Dim angle As String = Nothing
        Dim objectTable As Table = Nothing
        Dim px As String = Nothing
        Dim py As String = Nothing
        Dim pz As String = Nothing
        Dim objectPlacementRow As Row = Nothing
        Dim directionRatios As DoubleValueList = Nothing
        Dim deviationAngleFloat As Double = 0

        px = String.Empty
        py = String.Empty
        pz = String.Empty
        angle = String.Empty
        value = String.Empty
        ' The classification is attached only when the placement column is newly created.
        classificationIdentity = DCClassifications.GetClassificationIdentity(ClassificationNames.AtExchageOfClassifcation, ifcModel)
        If Not ifcModel.Tables.Contains(TableNames.IfcLocalPlacement) Then
            Exit Sub
        End If
        objectTable = ifcModel.Tables(TableNames.IfcLocalPlacement)
        placementIdentity = DCIdentities.GetIdentity("IfcProductRepresentation", ifcModel)
        placementIdentity.Metadata.SetItem("")

        ' An existing Representation column is reused as it stands; otherwise a new string column
        ' is added.
        If objectTable.Columns.Contains(AttributeNames.Representation) Then
            placementColumn = objectTable.Columns(AttributeNames.Representation)
        Else
            placementColumn = objectTable.Columns.Add(placementIdentity, ColumnType.String)
            placementColumn.Classifications.Add(classificationIdentity)
        End If

        ' read individual cells of table
        For Each objectRow In objectTable.Rows
            ' These are reset for each row so that values from the previous row cannot leak into
            ' this row's string.
            objectPlacementRow = Nothing
            value = String.Empty
            px = String.Empty
            py = String.Empty
            pz = String.Empty
            angle = String.Empty

            ' If either of the two reference hops fails, value stays empty and the row gets no
            ' cell.
            If objectRow.Helper.TryGetReferencedRow(AttributeIdentifiers.IfcObjectDefinition.IsDefinedBy, objectPlacementRow) Then
                Dim relativePlacementRow As Row = Nothing

                If objectPlacementRow.Helper.TryGetReferencedRow(AttributeIdentifiers.IfcObject.IsDefinedBy, relativePlacementRow) Then
                    Dim locationRow As Row = Nothing

                    If relativePlacementRow.Helper.TryGetReferencedRow("", locationRow) Then
                        Dim coordinates As MeasureValueList = Nothing

                        If locationRow.Helper.TryGetMeasureValueList("", coordinates) Then
                            ' A location that does not have exactly three coordinates skips the
                            ' whole row, including its angle, because Continue For moves on to the
                            ' next object row.
                            If coordinates.Count <> 3 Then
                                Continue For
                            End If

                            ' Each coordinate is formatted in the model's length unit.
                            px = Application.UnitUtility.MeasureValueString(coordinates.Items(0).Value, ifcModel.Units.LengthUnit)
                            py = Application.UnitUtility.MeasureValueString(coordinates.Items(1).Value, ifcModel.Units.LengthUnit)
                            pz = Application.UnitUtility.MeasureValueString(coordinates.Items(2).Value, ifcModel.Units.LengthUnit)
                        End If
                    End If

                    Dim refDirectionRow As Row = Nothing

                    ' When there is no reference direction, the angle stays empty, but the
                    ' coordinates are still written.
                    If relativePlacementRow.Helper.TryGetReferencedRow("", refDirectionRow) Then
                        directionRatios = Nothing

                        If refDirectionRow.Helper.TryGetDoubleValueList("", directionRatios) Then
                            Dim dx As Double = 0
                            Dim dy As Double = 0
                            deviationAngleFloat = 0
                            ' Only the first two ratios are read, so the list must have at least
                            ' two items and any Z component is ignored; the angle is a rotation in
                            ' the XY plane.
                            dx = directionRatios.Items(0)
                            dy = directionRatios.Items(1)
                            Dim direction As Vector3 = New Vector3(dx, dy, 0)
                            direction = direction.Norm()
                            dx = direction.mX
                            dy = direction.mY

                            ' The four exact axis directions map straight to 0, 90, 180 and 270
                            ' degrees. For example, a direction of (1, 0) gives 0 and (0, -1)
                            ' gives 270.
                            If dx = 0 AndAlso dy = 1 Then
                                deviationAngleFloat = 90
                            ElseIf dx = 0 AndAlso dy = -1 Then
                                deviationAngleFloat = 270
                            ElseIf dx = 1 AndAlso dy = 0 Then
                                deviationAngleFloat = 0
                            ElseIf dx = -1 AndAlso dy = 0 Then
                                deviationAngleFloat = 180
                            Else
                                Dim radians As Double = 0
                                ' Atan of dy/|dx| gives a value between -90 and 90 degrees, and
                                ' subtracting it from PI mirrors left-pointing directions. For
                                ' example, (-1, 1) gives atan(1) = 45°, which becomes 135; (-1,
                                ' -1) gives -45°, which becomes 225; (1, -1) stays at -45.
                                radians = System.Math.Atan(dy / System.Math.Abs(dx))
                                If dx < 0 Then
                                    radians = System.Math.PI - radians
                                End If
                                deviationAngleFloat = Matrix4.Rad2deg(radians)
                            End If

                            ' The angle is rounded to three decimals, for example 135.00000001
                            ' becomes 135. ToString without arguments formats it with the current
                            ' culture.
                            Dim roundedAngle As Double = System.Math.Round(deviationAngleFloat, 3)
                            angle = roundedAngle.ToString()
                        End If
                    Else
                        angle = ""
                    End If

                    ' Joins the three coordinate strings and the angle in a fixed order; parts
                    ' that were not found contribute empty strings.
                    value = "" & px & "" & py & "" & pz & "" & angle & ""
                End If
            End If

            ' Only rows that reached the concatenation above can have a non-empty value to store.
            If Not String.IsNullOrEmpty(value) Then
                objectRow.Cells.Add(placementColumn.Key, value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the address pass, but on the rows of one table. Each row follows
    ''' its own reference to an address row, the same four fields are copied into four new columns,
    ''' and no follow-up passes run.
    ''' </summary>
    Private Sub AddSecondaryAddress(ByRef ifcModel As Model)
        Dim addressReference As ReferenceValue = Nothing
        Dim stringList As StringValueList = Nothing
        Dim columnAddressLines As ColumnBase = Nothing
        Dim addressTable As Table = Nothing
        Dim identity As SemanticIdentity = Nothing
        Dim countryValue As StringValue = Nothing
        Dim columnAddressCountry As ColumnBase = Nothing
        Dim townValue As StringValue = Nothing
        Dim columnAddressTown As ColumnBase = Nothing
        Dim postalCodeValue As StringValue = Nothing
        Dim columnAddressPostalCode As ColumnBase = Nothing

        ' The pass does nothing when its source table is absent.
        If ifcModel.Tables.Contains(GetEntityIdentityKey("")) Then
            addressTable = ifcModel.Tables(GetEntityIdentityKey(""))
            ' add IfcAddress lines
            identity = GetFlatAddressIdentity("", "", ifcModel)
            columnAddressLines = addressTable.Columns.Add(identity, ColumnType.String, AggregationType.List)
            ' add IfcAddress postal code
            identity = GetFlatAddressIdentity("", "", ifcModel)
            columnAddressPostalCode = addressTable.Columns.Add(identity, ColumnType.String)
            identity = GetFlatAddressIdentity("", "", ifcModel)
            columnAddressTown = addressTable.Columns.Add(identity, ColumnType.String)
            identity = GetFlatAddressIdentity("", "", ifcModel)
            columnAddressCountry = addressTable.Columns.Add(identity, ColumnType.String)

            For Each addressRow In addressTable.Rows
                ' Rows without the reference get no cells; each of the four fields below is copied
                ' independently of the others.
                If addressRow.Helper.TryGetReferenceValue("", addressReference) Then
                    Dim referencedAddressRow As Row = ifcModel.Helper.GetTableRow(addressReference)

                    If referencedAddressRow.Helper.TryGetStringValueList("", stringList) Then
                        addressRow.Cells.Add(columnAddressLines.Key, stringList)
                    End If

                    If referencedAddressRow.Helper.TryGetStringValue("", postalCodeValue) Then
                        addressRow.Cells.Add(columnAddressPostalCode.Key, postalCodeValue)
                    End If

                    If referencedAddressRow.Helper.TryGetStringValue("", townValue) Then
                        addressRow.Cells.Add(columnAddressTown.Key, townValue)
                    End If

                    If referencedAddressRow.Helper.TryGetStringValue("", countryValue) Then
                        addressRow.Cells.Add(columnAddressCountry.Key, countryValue)
                    End If
                End If
            Next
        End If
    End Sub

#End Region

End Class
