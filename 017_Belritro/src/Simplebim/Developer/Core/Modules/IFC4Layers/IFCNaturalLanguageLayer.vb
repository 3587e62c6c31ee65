' Adds natural-language identities to the tables and columns of a model. Process looks only at
' tables whose source identity is a SemanticIdentity and that carry the semantic attribute
' classification. Each such table gets an entity identity built from its name. Each qualifying
' column then gets an attribute identity built from the table name plus either an IFC identity
' found on the column or the column's own name. The two classifications are resolved once before
' the loops, and no state is kept between calls.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

	''' <summary>
	''' Identifies columns that represent IFC-NL Entities or Attributes.
	''' </summary>
	Public NotInheritable Class IFCNaturalLanguageLayer
		Implements ILayerModule

#Region "Public Properties"
		Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
			Get
				' A new Guid is built from the same constant on every read, so every read compares
				' equal.
				Return New Guid("D5444D1D-33E3-4C6D-9B37-01C86509F492")
			End Get
		End Property

		Public ReadOnly Property Name As String Implements ILayerModule.Name
			Get
				Return "IFC Natural Language Layer"
			End Get
		End Property

		Public ReadOnly Property Description As String Implements ILayerModule.Description
			Get
				Return "IFC-NL Entities 추가"
			End Get
		End Property

		Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
			Get
				Return Nothing
			End Get
		End Property
#End Region

#Region "Public Methods"

		''' <summary>
		''' Processes the specified model.
		''' </summary>
		''' <param name="model"></param>
		Public Sub Process(model As Model) Implements ILayerModule.Process

			Dim ColumnBase As ColumnBase
			Dim ColumnIdentity As IdentityBase
			Dim SemanticClassification As ClassificationBase
			Dim SemanticClassificationTest As ClassificationBase

			ColumnIdentity = Nothing
			' The entity classification is resolved against the model and the attribute
			' classification against its cube. Both are read once and reused for every table and
			' column.
			SemanticClassification = DC.Classifications.GetClassificationIdentity(IFC4.Classifications.SemanticClassificationEntity, model)
			SemanticClassificationTest = DC.Classifications.GetClassificationIdentity(IFC4.Classifications.SemanticClassificationAttribute, model.Cube)

			For Each table In model.Tables
				If TypeOf (table.Identities.SourceIdentity) Is SemanticIdentity AndAlso table.Classifications.Contains(SemanticClassificationTest) Then

					' The table's identity is named from the table alone. The same variable is
					' then overwritten with each column's identity.
					Dim EntityIdentiy As IdentityBase = IFC4.Identities.GetNaturalLanguageEntityIdentity(table.Name, model.Cube)
					table.Identities.Add(EntityIdentiy)

					For Each ColumnBase In table.Columns
						' A column qualifies only if it has the attribute classification and lacks
						' the entity classification key. A column carrying both is skipped.
						If Not ColumnBase.Classifications.Contains(SemanticClassificationTest) Then Continue For
						If ColumnBase.Classifications.Contains(SemanticClassification.Key) Then Continue For

						' The order of tries matters. A column with a 4X2 identity uses it even if
						' it also has a 4X1 one. The plain column name is used only when neither
						' lookup succeeds.
						If IFC4.Identities.TryGetIfcIdentity(ColumnBase, IFC4.IfcVersion.Latest4X2, ColumnIdentity) Then
							EntityIdentiy = IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, ColumnIdentity, model.Cube)
						ElseIf IFC4.Identities.TryGetIfcIdentity(ColumnBase, IfcVersion.VERSION_4X1, ColumnIdentity) Then
							EntityIdentiy = IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, ColumnIdentity, model.Cube)
						Else
							EntityIdentiy = IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, ColumnBase.Name, model.Cube)
						End If

						' A qualifying column gains one identity per run of Process.
						ColumnBase.Identities.Add(EntityIdentiy)
					Next
				End If
			Next
		End Sub

#End Region

	End Class

End Namespace
