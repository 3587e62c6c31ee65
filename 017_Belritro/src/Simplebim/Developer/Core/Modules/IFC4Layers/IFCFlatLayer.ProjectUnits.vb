' Reads the model's project units, writes each unit's symbol as a string column on the first row
' of the Project table, and copies each unit onto the model's unit settings according to its
' runtime type. SetProjectUnits fills the mFlatUnitTypes field and replaces it on every call, so
' it must run before any code that reads that field. GetFlatUnitTypeColumn supplies one column per
' unit type. SetDefinitionClasses separately adds the service type classification to type tables
' that describe services.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units

Namespace simplebim.Developer.Core.Modules.IFC4Layers


	Partial Public NotInheritable Class IFCFlatLayer
		Implements DataCube.Layers.ILayerModule, IWithProgressReporting, IWithModuleConfiguration

		''' <summary>
		''' Keyed by unit type, so it holds at most one unit definition per type. It stays empty
		''' when the Project table is missing or has no rows.
		''' </summary>
		Dim mFlatUnitTypes As Dictionary(Of UnitType, UnitDefinitionBase)
		Dim mThermalTransmittanceClassification As SemanticClassification

		Private Sub SetProjectUnits(ByVal o As Model)
			' Reset first, so a model without a Project table or rows leaves the model's unit
			' settings untouched in the second loop below.
			mFlatUnitTypes = New Dictionary(Of UnitType, UnitDefinitionBase)
			Dim x As Table = o.Tables.Item(TableNames.Project)
			If x IsNot Nothing Then
				For Each r As Row In x.Rows
					' The unit lookup runs inside the row loop, so units are fetched only when the
					' Project table has at least one row.
					mFlatUnitTypes = Libraries.IFC4.Functions.GetUnits(o)
					For Each u As KeyValuePair(Of UnitType, UnitDefinitionBase) In mFlatUnitTypes
						Dim c As Columns.StringColumn = GetFlatUnitTypeColumn(x, u.Value.UnitType, o)
						' A Nothing column means the table already had that unit type's column, so
						' no symbol is written for that unit.
						If c IsNot Nothing Then r.Cells.Add(c.Key, u.Value.UnitSymbol)
					Next
					' Only the first Project row receives the unit symbols.
					Exit For
				Next
			End If

			'Set SI units in base formats
			For Each v As KeyValuePair(Of UnitType, UnitDefinitionBase) In mFlatUnitTypes
				' Each definition matches at most one branch by its runtime type. A type not
				' listed here stays in the dictionary but is not applied to the model. Volume,
				' volumetric flow rate and thermal transmittance go through helper methods instead
				' of a direct property assignment.
				If TypeOf v.Value Is LengthUnit Then
					o.Units.LengthUnit = CType(v.Value, LengthUnit)
				ElseIf TypeOf v.Value Is AreaUnit Then
					o.Units.AreaUnit = CType(v.Value, AreaUnit)
				ElseIf TypeOf v.Value Is VolumeUnit Then
					SetSIBaseUnitsInModelCubeVolumeUnit(o, CType(v.Value, VolumeUnit))
				ElseIf TypeOf v.Value Is MassUnit Then
					o.Units.MassUnit = CType(v.Value, MassUnit)
				ElseIf TypeOf v.Value Is AngleUnit Then
					o.Units.AngleUnit = CType(v.Value, AngleUnit)
				ElseIf TypeOf v.Value Is PowerUnit Then
					o.Units.PowerUnit = CType(v.Value, PowerUnit)
				ElseIf TypeOf v.Value Is PressureUnit Then
					o.Units.PressureUnit = CType(v.Value, PressureUnit)
				ElseIf TypeOf v.Value Is SoundPressureUnit Then
					o.Units.SoundPressureUnit = CType(v.Value, SoundPressureUnit)
				ElseIf TypeOf v.Value Is ForceUnit Then
					o.Units.ForceUnit = CType(v.Value, ForceUnit)
				ElseIf TypeOf v.Value Is ElectricCurrentUnit Then
					o.Units.ElectricCurrentUnit = CType(v.Value, ElectricCurrentUnit)
				ElseIf TypeOf v.Value Is TimeUnit Then
					o.Units.TimeUnit = CType(v.Value, TimeUnit)
				ElseIf TypeOf v.Value Is CountUnit Then
					o.Units.CountUnit = CType(v.Value, CountUnit)
				ElseIf TypeOf v.Value Is TemperatureUnit Then
					o.Units.TemperatureUnit = CType(v.Value, TemperatureUnit)
				ElseIf TypeOf v.Value Is LinearVelocityUnit Then
					o.Units.LinearVelocityUnit = CType(v.Value, LinearVelocityUnit)
				ElseIf TypeOf v.Value Is VolumetricFlowrateUnit Then
					SetSIBaseUnitsInModelCubeVolumetricFlowrateUnit(o, CType(v.Value, VolumetricFlowrateUnit))
				ElseIf TypeOf v.Value Is ThermalTransmittanceUnit Then
					SetSIBaseUnitsInModelCubeThermalTransmittanceUnit(o, CType(v.Value, ThermalTransmittanceUnit))
				End If
			Next
		End Sub

		Private Sub SetDefinitionClasses(ByVal o As Model)
			Dim x As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(KeyClassification.IfcTypeObject)
			Dim x2 As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(KeyClassification.IfcServices)
			' Resolved once before the loop, so the same classification object is added to every
			' matching table.
			Dim c As ClassificationBase = Libraries.DC.Classifications.GetClassificationIdentity(KeyClassification.simplebimServiceType, o)

			For Each t As Table In o.Tables
				' Only tables classified under the type object hierarchy are considered.
				If t.Classifications.Contains(x) Then
					' A type table gets the service type classification if it carries the service
					' type identity, or if TypeClassifiedAs gives a match against the services
					' hierarchy.
					If t.Identities.Contains(KeyIdentity.simplebimServiceType) OrElse
						TypeClassifiedAs(t.Classifications, x2) = True Then t.Classifications.Add(c)
				End If
			Next
		End Sub



#Region "Service Unit Columns"

		''' <summary> Returns 'Nothing' when the table already holds the column of the given unit type </summary>
		Private Function GetFlatUnitTypeColumn(o As Table, x As UnitType, y As Model) As Columns.StringColumn
			Dim c As Columns.StringColumn = Nothing

			' The identity depends on the unit type and the model's cube, and its key is also the
			' column key checked next.
			Dim unittypeid As SemanticIdentity = Libraries.IFC4.Identities.GetFlatUnitIdentity(x, y.Cube)
			If o.Columns.Contains(unittypeid.Key) Then
				Application.ReportWarning(String.Format(ModuleMessages.UnitTypeUnresolved, x))
				Return c
			End If

			'Create new service relation unit column
			c = CType(o.Columns.Add(unittypeid, ColumnType.String), Columns.StringColumn)
			' The new column is cleaned before it is classified and returned to the caller, which
			' writes the unit symbol into it.
			CleanServiceRelationUnitColumn(c)
			c.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(KeyClassification.simplebimFlatUnitType, y))
			c.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(KeyClassification.IfcFlatUnit, y))
			Return c
		End Function

#End Region


#Region "Post Processing"




#End Region

	End Class


End Namespace
