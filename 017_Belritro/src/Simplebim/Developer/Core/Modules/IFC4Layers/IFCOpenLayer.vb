' Converts tables that are marked as IFC entities or attributes into full-access tables. Process
' first resolves two classifications by their inheritance-hierarchy keys, plus the semantic IRI
' and search-path identities. It then gathers each table that matches at least one of these and is
' not already a FullAccessTable. Converting happens in a second pass, so model.Tables is not
' changed while the first loop enumerates it. Every converted table's name is reported inside a
' single report group.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

	''' <summary>
	''' 모든 엔터티 테이블을 OPEN으로 설정
	''' </summary>
	Public NotInheritable Class IFCOpenLayer
		Implements ILayerModule

#Region "Public Properties"

		Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
			Get
				Return New Guid("{5DA7ED1D-37E8-45D8-84DD-251EE5CA75F2}")
			End Get
		End Property

		Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property Name As String Implements ILayerModule.Name
			Get
				Return "IFC Open Layer"
			End Get
		End Property

		Public ReadOnly Property Description As String Implements ILayerModule.Description
			Get
				Return "엔터티를 open 테이블로 설정"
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
			Dim Table As Table   ' As DataCube.DataModel.Table

			Dim SemanticClassification As ClassificationBase
			Dim SemanticIdentity As IdentityBase
			Dim AttributeClassification As ClassificationBase
			Dim AttributeIdentity As IdentityBase

			' Looking classifications up through the inheritance-hierarchy key means tables
			' classified under that hierarchy key match the checks below.
			SemanticClassification = model.Cube.Classifications(IFC4.Classifications.GetInheritanceHierarchyKey(IFC4.Classifications.SemanticClassification))
			AttributeClassification = model.Cube.Classifications(IFC4.Classifications.GetInheritanceHierarchyKey(IFC4.Classifications.AttributeClassification))
			SemanticIdentity = model.Cube.Identities(IFC4.Identities.IfcSemanticIriIdentityKey)
			AttributeIdentity = DC.Identities.GetIdentity(BuiltInIdentities.SEARCH_PATH, model)

			Dim tablesToConvert As New List(Of Table)
			For Each Table In model.Tables
				' A table is dropped only when all four tests fail, so one match is enough to keep
				' it. The search-path identity is matched by object, while the other three are
				' matched by key.
				If Not Table.Classifications.Contains(SemanticClassification.Key) AndAlso
					Not Table.Identities.Contains(SemanticIdentity.Key) AndAlso
					Not Table.Classifications.Contains(AttributeClassification.Key) AndAlso
					Not Table.Identities.Contains(AttributeIdentity) Then
					Continue For
				End If

				' Tables that are already full access are neither reported nor converted again.
				If TypeOf (Table) Is FullAccessTable Then
					Continue For
				End If

				tablesToConvert.Add(Table)
			Next

			' The group heading announces the number of tables to convert. Its entries are the
			' table names, one per converted table.
			Application.StartReportGroup("변환할 테이블 수")
			For Each Table In tablesToConvert
				Application.ReportInformation(Table.Name)
				model.Tables.ConvertToFullAccess(Table)
			Next
			' This closes the group opened before the loop and is reached only if every conversion
			' returns normally.
			Application.EndReportGroup()
		End Sub
#End Region

	End Class

End Namespace
