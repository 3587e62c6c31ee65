' Part of a flat layer module that turns configuration entries into flags and fills in data on a
' flat data model: category cells, classification identities for type tables, and unit symbols.
' ApplyModuleConfiguration reads the stored configuration into boolean fields. The fill routines
' then work on the model. FillCategoriesClassification reads the _flatModel field, while
' FillInheritanceIdentities and AddUnits take a parameter of the same name that shadows the field,
' so callers choose which model they change. AddUnits also replaces _dictionaryOfUnits as a side
' effect.
Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.Modules
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Factories
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Units


Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer
	Implements ILayerModule
	Implements IWithProgressReporting
	Implements IWithModuleConfiguration

	' data
	Private _flatModel As Model
	''' <summary>
	''' Filled only by AddUnits, which first resets it to a new empty dictionary, so after a call it
	''' never holds units from an earlier model.
	''' </summary>
	Private _dictionaryOfUnits As Dictionary(Of UnitType, UnitDefinitionBase)

	' flat tables classificationtable
	Private _classification As ClassificationBase

	' module configuration
	Private _configuration As ModuleConfiguration

	Private _useFlatEntity As Boolean
	Private _useFlatType As Boolean
	Private _useFlatProperty As Boolean
	Private _useXsdPattern As Boolean
	Private _flatAttributes As Boolean
	Private _flatInheritance As Boolean
	Private _flatAttributeReferences As Boolean
	Private _useReadableLinksAttribute As Boolean

	''' <summary>
	''' Must run before the flags are read, because until then each flag keeps the Boolean default
	''' of False.
	''' </summary>
	Private Sub ApplyModuleConfiguration()
		' A missing or empty configuration gives fixed defaults: entity, type and property
		' flattening and attribute references on, and the other four flags off.
		If _configuration Is Nothing OrElse _configuration.Count = 0 Then
			_useFlatEntity = True
			_useFlatType = True
			_useFlatProperty = True
			_useXsdPattern = False

			_flatAttributes = False
			_flatInheritance = False
			_flatAttributeReferences = True

			_useReadableLinksAttribute = False
		Else
			' With any configuration entries present, each flag is simply whether the
			' configuration contains its entry, so every flag left out of the configuration ends
			' up False.
			_useFlatEntity = _configuration.Contains("")
			_useFlatType = _configuration.Contains("")
			_useFlatProperty = _configuration.Contains("")
			_useXsdPattern = _configuration.Contains("")

			_flatAttributes = _configuration.Contains("")
			_flatInheritance = _configuration.Contains("")
			_flatAttributeReferences = _configuration.Contains("")

			_useReadableLinksAttribute = _configuration.Contains("")
		End If

	End Sub

#Region "Methods"


#End Region


#Region "Events"

	Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
		Get
			Return Nothing
		End Get
	End Property

#End Region


	' *****************************************************************************************
	'
	' * Function:	void FillCategoriesClassification()
	'
	'	Purpose: aktualizuje kategorie pro formaty
	'
	' ******************************************************************************************
	Private Sub FillCategoriesClassification()
		' The True argument is passed through to GetGroupsByClassification along with the
		' classification looked up by key.
		For Each g In _flatModel.Groups.GetGroupsByClassification(_flatModel.Cube.Classifications(""), True)
			For Each r In g.Rows

				Dim categoryV As String = ""
				Dim columnV = r.Table.Columns("ics")
				' Rows whose table has no "ics" column are skipped, so tables without that column
				' are left unchanged.
				If columnV Is Nothing Then
					Continue For
				End If
				' Only rows with no string value there are filled, so an existing category is
				' kept; for example, an empty row in group "Walls" gets "Walls".
				If Not r.Helper.TryGetString(columnV.Key, categoryV) Then
					r.Cells.Add(columnV.Key, g.Name)
				End If
			Next
		Next

	End Sub

	' *****************************************************************************************
	'
	' * Function:	void FillInheritanceIdentities( _flatModel As Model)
	'
	'	Purpose: pridava identitu klasifikace tabulkam typu
	'
	' ******************************************************************************************
	Private Sub FillInheritanceIdentities(_flatModel As Model)
		Dim typeObjectNameV As String
		Dim classificationNameV As String
		typeObjectNameV = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcTypeObject")
		classificationNameV = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(BelriTroNames.ClassificationIfcConcreteCodeClass)


		Dim iClassificationIdentity = Libraries.DC.Classifications.GetClassificationIdentity("FlatTypes", _flatModel)
		For Each t In _flatModel.Tables
			If Not t.Classifications.Contains(typeObjectNameV) Then
				Continue For
			End If
			' A type table is skipped only when it both lacks the IdentityKey identity and already
			' has the concrete code class; every other type table gets the FlatTypes identity.
			If Not t.Identities.Contains("IdentityKey") AndAlso t.Classifications.Contains(classificationNameV) Then
				Continue For
			End If
			t.Classifications.Add(iClassificationIdentity)

		Next

	End Sub

	' *****************************************************************************************
	'
	' * Function:	void AddUnits(_flatModel As Model)
	'
	'	Purpose: aktualizuje jednotky pro atributy
	'
	' ******************************************************************************************
	Private Sub AddUnits(_flatModel As Model)
		_dictionaryOfUnits = New Dictionary(Of UnitType, UnitDefinitionBase)
		Dim unitTable = _flatModel.Tables(DCNames.UnitTableName)
		' Without a unit table the method returns early, leaving the dictionary empty and the
		' model's units untouched.
		If unitTable Is Nothing Then
			Return
		End If
		_dictionaryOfUnits = Libraries.IFC4.Functions.GetUnits(_flatModel)
		For Each item In _dictionaryOfUnits
			' The units are registered on the model first, because the loop below reads them back
			' from _flatModel.Units.
			_flatModel.Units.SetUnit(item.Value)
		Next
		For Each r In unitTable.Rows
			For Each u In _flatModel.Units
				Dim column = GetFlatUnitTypeColumn(unitTable, u.UnitType, _flatModel)
				' Unit types with no matching column or an empty symbol are skipped and write
				' nothing.
				If column IsNot Nothing AndAlso Not String.IsNullOrEmpty(u.UnitSymbol) Then
					r.Cells.Add(column.Key, u.UnitSymbol)
				End If
			Next
			' Only the first row of the unit table receives symbols; if the table has no rows, no
			' cells are written.
			Exit For
		Next
	End Sub
End Class
End Namespace
