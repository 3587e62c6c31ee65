' Upgrades a cube model read from IFC2x3 to the IFC4 layout when it runs as a model layer. Process
' first flags IfcObject-classified columns as list-of-list. Only for a model with an IfcElement
' table and no Simplebim core version in its metadata, it then reclassifies IfcObject tables as
' IfcRoot, adds the IFC4 tables, classifications, jumps and identities, and stamps the metadata.
' In either case it then adds opening and filling identities. When the model has 3D reference
' geometry, it also gives an actor to each row that lacks one in every table with a Geometry ID
' column.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Tables
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class CubeLayerUpgradeIfc2x3ModelToIfc4
	Implements ICubeModelLayer
	Public Sub Process(model As Model) Implements ICubeModelLayer.Process
		If model.Tables.Contains("IfcObject") Then
			Dim ifcObjectClassification = Classifications.GetClassification("IfcObject", model.Cube)
			For Each table In model.Tables
				For Each column In table.Columns
					' Set to true for columns directly classified with IfcObject; all other
					' columns keep their existing value.
					If column.Classifications.ContainsDirectly(ifcObjectClassification) Then column.IsListOfList = True
				Next
			Next

			' The core version written at the end of this block makes this condition false
			' afterwards, so this layer upgrades a given model at most once.
			If Not model.Metadata.Contains(MetadataKeys.SimplebimCoreVersion) AndAlso model.Tables.Contains("IfcElement") Then
				model.Metadata.SetItem(MetadataKeys.IfcVersion, IfcTable.Versions.Ifc4)

				ChangeIfcObjectToIfcRoot(model)

				' Add new tables and columns
				Dim modelHierarchy = GetModelHierarchy(TableType.FullAccess)
				RemoveDummyColumns(modelHierarchy)
				Tables.AddTables(model, modelHierarchy, False)

				UpgradeConnectionGeometries(model)

				' These run after AddTables, so the tables added from the hierarchy already exist
				' when the classifications are built.
				Classifications.AddInheritanceHierarchyClassification(model, True)
				Classifications.AddModelHierarchyClassification(model, True)
				AddNewJumps(model)

				Jump.AddJumpColumns(model, False)
				Identities.AddBelritroIdentitiesToIfcTables(model)

				RenameBooleanLists(model)
				RemoveDeprecatedEntities(model)

				model.Metadata.SetItem(MetadataKeys.Upgraded, True)
				model.Metadata.SetItem(MetadataKeys.SimplebimExtensionsUsed, String.Join(",", {"upgrade", "Ifc4"}))
				model.Metadata.SetItem(MetadataKeys.SimplebimCoreVersion, Application.Version.RawVersion)
			End If

			Jump.AddOpeningAndFillingsBelritroIdentities(model)

			If model.HasReferenceGeometry3D Then
				For Each table In model.Tables
					If table.Columns.Contains("Geometry ID") Then
						EnsureGeometriesInColumn(table)
					End If
				Next
			End If
		End If
	End Sub

	Private Sub EnsureGeometriesInColumn(table As Table)
		For Each row In table.Rows
			' Rows that already have geometry or a transformation are left as they are. Every
			' other row gets a new actor built from a default Matrix4, so each row in the table
			' ends up referencing an actor.
			If Not row.HasReferenceGeometry3D AndAlso Not row.HasTransformation3D Then
				Dim actor = table.Model.ReferenceGeometry3D.Actors.Add(New Matrix4().Get())
				row.ReferenceGeometry3D.AddActor(actor.Key)
			End If
		Next
	End Sub

	Private Sub ChangeIfcObjectToIfcRoot(model As Model)
		Dim objectClassification = Classifications.GetClassification(IfcClass.Ifc4ObjectName, model.Cube)
		Dim rootClassification = Classifications.GetClassification(IfcClass.RootName, model.Cube)

		For Each table In model.Tables
			' Only tables directly classified with the object classification are changed, and
			' within them only the directly classified columns; columns of other tables keep the
			' old classification.
			If table.Classifications.ContainsDirectly(objectClassification) Then
				table.Classifications.Remove(objectClassification)
				table.Classifications.Add(rootClassification)

				For Each column In table.Columns
					If column.Classifications.ContainsDirectly(objectClassification) Then
						column.Classifications.Remove(objectClassification)
						column.Classifications.Add(rootClassification)
					End If
				Next
			End If
		Next
	End Sub
End Class
End Namespace
