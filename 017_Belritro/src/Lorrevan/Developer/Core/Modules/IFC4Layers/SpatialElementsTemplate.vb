' Adds derived columns and cells to a model's tables: owner names and a list of doubles from
' permitted actors on CLASS, plus address-style values copied into SPACE and TABLE_2 rows.
' Apply(ModelView) forwards to Apply(Model), which stores the model's IFC version in a field and
' then runs three checks in a fixed order; the first check ends by calling ActorDataCheck2 on the
' same CLASS table. Each check does nothing when its table is absent and creates its columns
' before visiting any row. A cell is filled only when every lookup along its chain succeeds, so
' rows whose chain breaks are left without that cell.
Option Explicit On
Option Strict On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Lorrevan.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Represents a template for spatial elements.
    ''' </summary>
    Public Class SpatialElementsTemplate
        Implements ITemplateModule

        Private _classification As SemanticClassification
        ''' <summary>
        ''' Holds the IFC version read by the most recent Apply(Model) call and is overwritten on
        ''' every call, so it reflects only the last model applied.
        ''' </summary>
        Private _ifcVersion As IfcVersion

        ''' <summary>
        ''' Gets the GUID of the template.
        ''' </summary>
        Public ReadOnly Property Guid As Guid Implements ITemplateModule.Guid
            Get
                ' A new Guid is parsed on every read, but always from the same text, so callers
                ' always see one stable identity for this template.
                Return New Guid("D9357349-6E77-470B-98B8-4E4AF5A331A7")
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the template.
        ''' </summary>
        Public ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "IFC4 Spatial elements"
            End Get
        End Property

        ''' <summary>
        ''' Gets the description of the template.
        ''' </summary>    
        Public ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "Template for IFC4 spatial elements."
            End Get
        End Property

        ''' <summary>
        ''' Determines whether the template is enabled.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        ''' <summary> 
        ''' Gets the image associated with the template.
        ''' </summary>
        Public ReadOnly Property Image As Drawing.Bitmap Implements ITemplateModule.Image
            Get
                ' Always Nothing, so callers showing the template must cope with a missing image.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Applies the template to the model view.
        ''' </summary>
        ''' <param name="modelView">The model view to apply the template to.</param>
        Public Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply
            ' Only the view's Model is passed on; the view is otherwise not touched here.
            Apply(modelView.Model)
        End Sub

        ''' <summary>
        ''' Applies the template to the model.
        ''' </summary>
        ''' <param name="o">The model to apply the template to.</param>
        Friend Sub Apply(o As Model)
            ' The version is read before any check runs, so it is already set while the checks
            ' work on the model.
            _ifcVersion = Identities.GetIfcVersion(o)
            ' Runs first and also covers ActorDataCheck2, because that call sits at the end of
            ' this method and reuses its CLASS table.
            Case_066_ModelCheck1(o)
            Case_117_ModelCheck3(o)
            RelContainedInSpatialStructureCheck4(o)
        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the model has changed.
        ''' </summary>
        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
                ' True in every case, even when none of the checked tables exist and nothing is
                ' added.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the model view has changed.
        ''' </summary>
        ''' <remarks>Templates may add columns to tables in the model, therefore they should have access to the model view API.</remarks>
        Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the reference geometry has changed.
        ''' </summary>
        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Adds the owning organization and person columns to the CLASS table.
        ''' </summary>
        ''' <param name="o">The model.</param>
        Private Sub Case_066_ModelCheck1(ByRef o As Model)
            ' When there is no CLASS table, both the name columns and the actor data step are
            ' skipped.
            If o.Tables.Contains("CLASS") Then

                Dim myTable As Table = o.Tables("CLASS")

                Dim flatActorOrganizationIdentity As SemanticIdentity = Identities.GetFlatActorOrganizationIdentity("NAME", "Organization", o.Cube)
                ' Both name columns are added before the row loop, so they exist on CLASS even
                ' when no row receives a value.
                Dim col_AO As ColumnBase = myTable.Columns.Add(flatActorOrganizationIdentity, ColumnType.String)

                Dim flatActorPersonIdentity As SemanticIdentity = Identities.GetFlatActorPersonIdentity("NAME", "Organization", o.Cube)
                Dim col_AP As ColumnBase = myTable.Columns.Add(flatActorPersonIdentity, ColumnType.String)

                ' The chain for each row runs CLASS row, then each OWNINGUSER reference, then an
                ' actor row whose table has the ACTOR identity, then its Organization reference,
                ' then its IFCORGANIZATION reference, then the final row; a failed Try step drops
                ' only that reference.
                For Each row As Row In myTable.Rows
                    Dim refVals As ReferenceValueList = Nothing
                    ' OWNINGUSER may hold several references and each is followed, so a row with
                    ' several matching owners reaches Cells.Add once per match for the same
                    ' column.
                    If row.Helper.TryGetReferenceValueList("OWNINGUSER", refVals) Then
                        For Each rv As ReferenceValue In refVals
                            Dim actorRow As Row = o.Helper.GetTableRow(rv)
                            ' The identity test uses the table named by the reference's TableKey;
                            ' the row itself was already fetched on the line above.
                            If o.Tables(rv.TableKey).Identities.Contains("ACTOR") Then
                                Dim flatActorOrganizationRefs As ReferenceValue = Nothing
                                If actorRow.Helper.TryGetReferenceValue("Organization", flatActorOrganizationRefs) Then
                                    Dim flatActorOrganizationRow As Row = o.Helper.GetTableRow(flatActorOrganizationRefs)
                                    Dim flatActorPersonRef As ReferenceValue = Nothing
                                    If flatActorOrganizationRow.Helper.TryGetReferenceValue("IFCORGANIZATION", flatActorPersonRef) Then
                                        Dim flatActorPersonRow As Row = o.Helper.GetTableRow(flatActorPersonRef)
                                        ' The table of the last row in the chain decides the
                                        ' target. A PERSON row fills col_AP, an ACTOR row fills
                                        ' col_AO, and any other table adds nothing.
                                        If flatActorPersonRow.Table.Identities.Contains("PERSON") Then
                                            Dim OrganizationString As StringValue = Nothing
                                            If flatActorPersonRow.Helper.TryGetStringValue("NAME", OrganizationString) Then
                                                row.Cells.Add(col_AP.Key, OrganizationString)
                                            End If
                                        ElseIf flatActorPersonRow.Table.Identities.Contains("ACTOR") Then
                                            Dim OrganizationValue As StringValue = Nothing
                                            If flatActorPersonRow.Helper.TryGetStringValue("NAME", OrganizationValue) Then
                                                row.Cells.Add(col_AO.Key, OrganizationValue)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                ' Runs after the name columns are filled and only on the CLASS table, so it shares
                ' the existence check above.
                ActorDataCheck2(myTable)
            End If
        End Sub


        ''' <summary>
        ''' Adds the values of permitted actors to the given table.
        ''' </summary>
        ''' <param name="o">The table.</param>
        Private Sub ActorDataCheck2(o As Table)
            ' The list-aggregated double column is created before the loop; the table is cast to
            ' ModelItemBase to reach its Model and Cube.
            Dim actorColumn As ColumnBase = o.Columns.Add(Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("ACTOR", CType(o, ModelItemBase).Model), ColumnType.Double, AggregationType.List)
            ' All identities are looked up once from the cube, and their keys are reused for every
            ' row.
            Dim owningUserRelationship As IdentityBase = CType(o, ModelItemBase).Cube.Identities("OWNINGUSER")
            Dim actorRelationship As IdentityBase = CType(o, ModelItemBase).Cube.Identities("ACTOR_RELATIONSHIP")
            Dim ownerHistoryRelationship As IdentityBase = CType(o, ModelItemBase).Cube.Identities("OWNERHISTORY")
            Dim entityConstraintIdentity As IdentityBase = CType(o, ModelItemBase).Cube.Identities("ENTITY_CONSTRAINT")
            Dim actorValueRelationship As IdentityBase = CType(o, ModelItemBase).Cube.Identities("ACTOR_RELATIONSHIP")
            For Each row As Row In o.Rows
                Dim actorCell As Cell = row.Cells(owningUserRelationship.Key)
                ' Rows whose OWNINGUSER cell is not OK are skipped; an OK cell must hold a
                ' ReferenceValueList, or the CType below throws InvalidCastException.
                If actorCell.Status = CellStatus.OK Then
                    Dim actorList As ReferenceValueList = CType(CType(actorCell.Value, Object), ReferenceValueList)
                    For Each actor As ReferenceValue In actorList
                        Dim actorTableRow As Row = CType(o, ModelItemBase).Model.Helper.GetTableRow(actor)
                        ' Only actor rows whose table carries this relationship identity are
                        ' examined further.
                        If actorTableRow.Table.Identities.Contains(actorRelationship) Then
                            Dim attrCell As Cell = actorTableRow.Cells(ownerHistoryRelationship.Key)
                            ' AndAlso makes the StringValue cast run only on an OK cell, and only
                            ' the value PERMIT lets the row continue.
                            If attrCell.Status = CellStatus.OK AndAlso CType(CType(attrCell.Value, Object), StringValue).Value = "PERMIT" Then
                                ' attrCell is reused and now points at the constraint cell of the
                                ' same actor row.
                                attrCell = actorTableRow.Cells(entityConstraintIdentity.Key)
                                If attrCell.Status = CellStatus.OK Then
                                    ' The constraint cell must hold a ReferenceValue; the row it
                                    ' points to is checked for Nothing before use.
                                    Dim referencedRow As Row = CType(o, ModelItemBase).Model.Helper.GetTableRow(CType(CType(attrCell.Value, Object), ReferenceValue))
                                    If referencedRow IsNot Nothing Then
                                        attrCell = referencedRow.Cells(actorValueRelationship.Key)
                                        If attrCell.Status = CellStatus.OK Then
                                            Dim ActorValue As DoubleValueList = CType(CType(attrCell.Value, Object), DoubleValueList)
                                            ' The DoubleValueList is added as read, and one CLASS
                                            ' row with several permitted actors reaches this Add
                                            ' once per actor.
                                            row.Cells.Add(actorColumn.Key, ActorValue)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the address columns to the SPACE table.
        ''' </summary>
        ''' <param name="o">The model.</param>
        Private Sub Case_117_ModelCheck3(ByRef o As Model)
            ' When there is no SPACE table, no address columns are added.
            If o.Tables.Contains("SPACE") Then
                Dim relContainedInSpatialStructure As Table = o.Tables("SPACE")

                ' Four columns are built from the CONTAINS prefix and the names Name, Elevation,
                ' RelatingObject.Name and RelatingObject.Elevation; only the first is
                ' list-aggregated, and addressIdentity is reused for each.
                Dim addressIdentity As SemanticIdentity = Identities.GetFlatAddressIdentity("CONTAINS", "Name", o.Cube)
                Dim listColumn As ColumnBase = relContainedInSpatialStructure.Columns.Add(addressIdentity, ColumnType.String, AggregationType.List)
                addressIdentity = Identities.GetFlatAddressIdentity("CONTAINS", "Elevation", o.Cube)
                Dim valueColumn1 As ColumnBase = relContainedInSpatialStructure.Columns.Add(addressIdentity, ColumnType.String)
                addressIdentity = Identities.GetFlatAddressIdentity("CONTAINS", "RelatingObject.Name", o.Cube)
                Dim valueColumn2 As ColumnBase = relContainedInSpatialStructure.Columns.Add(addressIdentity, ColumnType.String)
                addressIdentity = Identities.GetFlatAddressIdentity("CONTAINS", "RelatingObject.Elevation", o.Cube)
                Dim valueColumn3 As ColumnBase = relContainedInSpatialStructure.Columns.Add(addressIdentity, ColumnType.String)

                ' Each row follows REFERENCE_1 to one related row, copies VALUE_LIST_1 into the
                ' list column and VALUE_1 to VALUE_3 into the three value columns, each
                ' independently; a related row with VALUE_1 and VALUE_3 but no VALUE_2 fills the
                ' first and third value columns and leaves the second empty.
                For Each row As Row In relContainedInSpatialStructure.Rows
                    Dim relatedRef As ReferenceValue = Nothing
                    ' Rows without a REFERENCE_1 value get none of the four cells.
                    If row.Helper.TryGetReferenceValue("REFERENCE_1", relatedRef) Then
                        Dim relatedRow As Row = o.Helper.GetTableRow(relatedRef)
                        Dim listValue As StringValueList = Nothing
                        If relatedRow.Helper.TryGetStringValueList("VALUE_LIST_1", listValue) Then
                            row.Cells.Add(listColumn.Key, listValue)
                        End If
                        Dim value1 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_1", value1) Then
                            row.Cells.Add(valueColumn1.Key, value1)
                        End If
                        Dim value2 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_2", value2) Then
                            row.Cells.Add(valueColumn2.Key, value2)
                        End If
                        Dim value3 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_3", value3) Then
                            row.Cells.Add(valueColumn3.Key, value3)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds the address columns to the second spatial table.
        ''' </summary>
        ''' <param name="o">The model.</param>
        Private Sub RelContainedInSpatialStructureCheck4(ByRef o As Model)
            ' Mirrors the SPACE check for TABLE_2: it uses the PREFIX_2 identities and follows
            ' REFERENCE_2, but reads the same VALUE_LIST_1 and VALUE_1 to VALUE_3 names from the
            ' related row.
            If o.Tables.Contains("TABLE_2") Then
                Dim spatialTable As Table = o.Tables("TABLE_2")

                Dim addressIdentity As SemanticIdentity = Identities.GetFlatAddressIdentity("PREFIX_2", "Name", o.Cube)
                ' As in the SPACE check, only the Name column is list-aggregated; the other three
                ' hold single strings.
                Dim listColumn As ColumnBase = spatialTable.Columns.Add(addressIdentity, ColumnType.String, AggregationType.List)
                addressIdentity = Identities.GetFlatAddressIdentity("PREFIX_2", "Elevation", o.Cube)
                Dim valueColumn1 As ColumnBase = spatialTable.Columns.Add(addressIdentity, ColumnType.String)
                addressIdentity = Identities.GetFlatAddressIdentity("PREFIX_2", "RelatingObject.Name", o.Cube)
                Dim valueColumn2 As ColumnBase = spatialTable.Columns.Add(addressIdentity, ColumnType.String)
                addressIdentity = Identities.GetFlatAddressIdentity("PREFIX_2", "RelatingObject.Elevation", o.Cube)
                Dim valueColumn3 As ColumnBase = spatialTable.Columns.Add(addressIdentity, ColumnType.String)

                For Each row As Row In spatialTable.Rows
                    Dim relatedRef As ReferenceValue = Nothing
                    ' Rows without a REFERENCE_2 value keep all four new columns empty.
                    If row.Helper.TryGetReferenceValue("REFERENCE_2", relatedRef) Then
                        Dim relatedRow As Row = o.Helper.GetTableRow(relatedRef)
                        Dim listValue As StringValueList = Nothing
                        ' Each of the four copies below is tried on its own, so a missing value on
                        ' the related row leaves just that one column empty.
                        If relatedRow.Helper.TryGetStringValueList("VALUE_LIST_1", listValue) Then
                            row.Cells.Add(listColumn.Key, listValue)
                        End If
                        Dim value1 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_1", value1) Then
                            row.Cells.Add(valueColumn1.Key, value1)
                        End If
                        Dim value2 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_2", value2) Then
                            row.Cells.Add(valueColumn2.Key, value2)
                        End If
                        Dim value3 As StringValue = Nothing
                        If relatedRow.Helper.TryGetStringValue("VALUE_3", value3) Then
                            row.Cells.Add(valueColumn3.Key, value3)
                        End If
                    End If
                Next
            End If
        End Sub

    End Class

End Namespace
