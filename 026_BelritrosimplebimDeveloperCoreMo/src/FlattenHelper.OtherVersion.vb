Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Units

' Members of FlattenHelper that nothing calls, for column kinds (LabelValue, ArrayValue, SingleValue) this cube's ColumnType lacks: kept out of the build (README).

Public Class FlattenHelper

	''' <summary>
	''' Creates a flat column using a semantic identity.
	''' </summary>
	''' <param name="tablecolumntype">The table column type: SV, R, MV, L, BV, AV, IV.</param>
	''' <param name="nativeunittype">The native unit type for a measure value column.</param>
	Friend Shared Sub CreateFlatColumn(table As DataModel.Table, identity As DataCube.Identification.SemanticIdentity, tablecolumntype As String, nativeunittype As UnitType)
		Dim newcolumn As DataModel.ColumnBase
		' set the table column type 
		Select Case tablecolumntype
			' An unknown type code creates no column and raises no error.
			Case "SV"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.String)
			Case "R"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.ReferencedBy)
			Case "MV"
				' Only measure columns use nativeunittype, and they always aggregate by Sum.
				newcolumn = table.Columns.Add(identity, nativeunittype, AggregationType.Sum)
			Case "L"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.LabelValue)
			Case "BV"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.Boolean)
			Case "AV"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.ArrayValue)
			Case "IV"
				newcolumn = table.Columns.Add(identity, DataModel.Columns.ColumnType.Integer)
		End Select
	End Sub

	''' <summary>
	''' Sets up a new flat property column.
	''' </summary>
	''' <param name="tablecolumntype">The table column type: SV, R, MV, L, BV, AV, IV.</param>
	''' <param name="propertyunittype">The native unit type for the property</param>
	Friend Shared Sub SetupFlatProperyColumn(model As DataModel.Model, table As DataModel.Table, targettable As DataModel.Table, entityname As String, entitytype As String, attributename As String, attributetype As String, tablecolumntype As String, propertyunittype As UnitType)
		Dim identity As DataCube.Identification.SemanticIdentity
		identity = Identities.GetFlatPropertySingleValueIdentity(entityname, entitytype, attributename, attributetype, tablecolumntype, model)

		' check if we have it already
		If table.Columns.Contains(identity.Key) Then
			CreateFlatColumn(targettable, identity, tablecolumntype, propertyunittype)
		Else
			' the table also holds a flat table because this is Module level. Thus we check if this group already has been transferred and we can reuse the column 
			' that only exists after transferred.
			Dim newattributeidentity = CType(Identities.GetFlatPropertySingleValueIdentityForType(entityname, entitytype, attributename, attributetype, tablecolumntype, model), Identification.SemanticIdentity)
			If table.Columns.Contains(newattributeidentity.Key) Then
				CreateFlatColumn(targettable, newattributeidentity, tablecolumntype, propertyunittype)
			End If
		End If

	End Sub


	' Three branches of TransferValue's Select Case column.ColumnType, for column kinds (LabelValue, ArrayValue,
	' SingleValue) that this cube's ColumnType does not have, so that no column of the built cube reaches them.
	Friend Shared Sub TransferValue(column As DataModel.ColumnBase, targettable As DataModel.Table, targetcolumnidentity As DataCube.Identification.SemanticIdentity)
		Dim targetcolumn As DataModel.ColumnBase
			Select Case column.ColumnType
				Case DataModel.Columns.ColumnType.LabelValue
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.LabelValue, column.AggregationType)
				Case DataModel.Columns.ColumnType.ArrayValue
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.ArrayValue, column.AggregationType)
				Case DataModel.Columns.ColumnType.SingleValue
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.SingleValue, column.AggregationType)
			End Select
	End Sub

End Class
