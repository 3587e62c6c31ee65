' Migrates one related row into a flat row. DoRowMigration reads the ObjectType text of row x,
' then picks one migration routine from the identity or classification of x's table. For service
' relations it also recurses into each referenced building row, passing True and the same row o.
' MigrateFlatZoneDimensions repeats one property migration for four measures.
' CleanServiceRelationColumns cleans the non-reference unit columns that carry
' mThermalTransmittanceClassification, in tables that also carry it.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units

' Members of IFCFlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Namespace simplebim.Developer.Core.Modules.IFC4Layers
	Partial Public NotInheritable Class IFCFlatLayer

		''' <summary>
		''' Row o belongs to table t and row x to table ct. The ElseIf chain stops at the first
		''' match, so a table with several of these identities is handled only by the earliest
		''' branch.
		''' </summary>
		Private Sub DoRowMigration(ByVal o As Row, ByVal x As Row, ByVal y As Boolean, ByVal z As Model)
			Dim td As Cell, t As Table, ts As String, ct As Table, tx As Row, cx As ColumnBase
			cx = Nothing : tx = Nothing : td = Nothing
			t = o.Table : ct = x.Table

			'Process column values --------------------------------------------------------------------------------------------
			Dim tColObjectType As ColumnBase = ct.Columns(KeyColumn.ObjectType)
			' ts is left empty when ct has no ObjectType column or when the cell holds no value.
			' Only the product representation and nest branches receive it.
			If tColObjectType Is Nothing Then
				ts = ""
			Else
				Dim tRowObjectType As Cell = x.Cells(tColObjectType.Key)
				If tRowObjectType.Status = CellStatus.HasValue Then
					' The cast assumes the ObjectType cell holds a StringValue.
					ts = CType(tRowObjectType.Value, CellValues.StringValue).Value 'Saved for later reapplication when fixing naming
				Else
					ts = ""
				End If
			End If


			'Process tables ---------------------------------------------------------------------------------------------------
			If ct.Identities.Contains(KeyTable.IfcProductRepresentation) Then
				MigrateFlatProductRepresentation(t, o, ct, x, ts, y, z)

			ElseIf ct.Classifications.Contains(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(KeyClassification.IfcRelServicesBuildings)) Then
				' The relation is migrated first. Then each row that the ServiceToBuildingObject
				' cell references is run through DoRowMigration again with True. That run
				' dispatches on the referenced row's own table.
				MigrateFlatServiceRelation(o, x, z)
				If ct.TryGetColumn(KeyColumn.ServiceToBuildingObject, cx) Then
					td = x.Cells(cx.Key)
					If td.Status = CellStatus.HasValue Then
						' Rows(z) resolves the references against the model z.
						For Each tx In CType(td.Value, CellValues.ReferenceValueList).Rows(z)
							DoRowMigration(o, tx, True, z)
						Next
					End If
				End If

			ElseIf ct.Identities.Contains(KeyTable.IfcRelNests) Then
				MigrateFlatNestRelations(t, o, ct, x, ts, y, z)

			ElseIf ct.Identities.Contains(KeyTable.IfcZoneDimensions) Then
				MigrateFlatZoneDimensions(t, o, ct, x, y, z)

			ElseIf ct.Identities.Contains(KeyTable.IfcRelAssociatesMaterial) Then
				MigrateFlatMaterialRelations(t, o, ct, x, y, z)

			ElseIf ct.Identities.Contains(KeyTable.IfcRelAssignsToGroup) Then
				MigrateFlatGroupRelations(t, o, ct, x, y, z)

			ElseIf ct.Identities.Contains(KeyTable.IfcRelFlowControlElements) Then
				MigrateFlatFlowControlRelations(t, o, ct, x, y, z)
			End If
		End Sub

		Private Sub MigrateFlatZoneDimensions(o As Table, t As Row, x As Table, tx As Row, y As Boolean, z As Model)
			' Each call pairs a relation column with the target column that receives its property,
			' for example Perimeter_ProductToServiceRelation with Perimeter.
			PropertiesFromRelationMigration(o, t, x, tx, KeyColumn.Perimeter_ProductToServiceRelation, KeyColumn.Perimeter, y, z)
			PropertiesFromRelationMigration(o, t, x, tx, KeyColumn.GrossArea_ProductToServiceRelation, KeyColumn.GrossArea, y, z)
			PropertiesFromRelationMigration(o, t, x, tx, KeyColumn.NetArea_ProductToServiceRelation, KeyColumn.NetArea, y, z)
			PropertiesFromRelationMigration(o, t, x, tx, KeyColumn.Height_ProductToServiceRelation, KeyColumn.Height, y, z)
		End Sub

		Private Sub CleanServiceRelationColumns(o As Model)
			'Clean unit columns in service relation tables
			For Each t As Table In o.Tables
				' The table must carry the classification, and then each column must carry it as
				' well.
				If t.Classifications.Contains(mThermalTransmittanceClassification) = False Then Continue For
				For Each col As ColumnBase In t.Columns
					If col.Classifications.Contains(mThermalTransmittanceClassification) = False Then Continue For
					' Reference columns are skipped even when they are classified.
					If col.IsReferenceColumn Then Continue For
					If col.HasUnitsDefined Then CleanServiceRelationUnitColumn(col)
				Next
			Next
		End Sub

End Class
End Namespace
