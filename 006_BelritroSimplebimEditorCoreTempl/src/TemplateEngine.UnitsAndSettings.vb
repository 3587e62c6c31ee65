Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Utility
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.Utility
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

	''' <summary>
	''' Created on the first author or license item and kept on the instance, so a later call reuses
	''' it and does not load it from the model again.
	''' </summary>
	Private _copyrightInfo As CopyrightInfo

#Region "Resolve Units Of Model And Template And Generate TransformationTable"

	''' <summary>
	''' Resolves units from ModelView (only valid units).
	''' </summary>
	Private Function ResolveModelUnits() As Dictionary(Of UnitType, UnitDefinitionBase)
		' Keyed by UnitType; items with an empty ModelValue or an unresolvable unit are left out,
		' so callers must expect missing unit types.
		Dim modelUnits = New Dictionary(Of UnitType, UnitDefinitionBase)
		Try
			Application.StartReportGroup("Resolving model units")
			For Each templateItem As TemplateItemBase In m_Items
				If Not templateItem.IsValid Then Continue For
				Dim unit As UnitDefinitionBase = Nothing
				If TypeOf templateItem Is SetUnits Then
					Dim unitItem As SetUnits = DirectCast(templateItem, SetUnits)
					If Not String.IsNullOrEmpty(unitItem.ModelValue) Then
						' Monetary units are built straight from the model text and are not looked
						' up, so an unknown currency code still produces a unit, and this type
						' never reaches the unsupported-unit error.
						If unitItem.UnitType = UnitType.Monetary Then
							unit = New MonetaryUnit(unitItem.ModelValue)
						Else
							unit = Application.UnitUtility.GetUnitDefinition(unitItem.ModelValue)
						End If
						If unit Is Nothing Then
							Application.ReportError($"Unsupported unit for {unitItem.UnitType.ToString()}: {unitItem.ModelValue}")
						Else
							' Dictionary.Add throws if two valid items share a UnitType; the catch
							' below then stops the loop and the units collected so far are
							' returned.
							modelUnits.Add(unitItem.UnitType, unit)
						End If
					End If
				End If
			Next
		Catch ex As Exception
			Application.ReportError($"Resolving model units failed with the following message: {ex.Message}")
		End Try
		' Sits outside the Try so the group opened above is closed even when the loop fails.
		Application.EndReportGroup()
		Return modelUnits
	End Function

	''' <summary>
	''' Resolves units from template (only valid units).
	''' </summary>
	Private Function ResolveTemplateUnits() As Dictionary(Of UnitType, UnitDefinitionBase)
		Dim templateUnits = New Dictionary(Of UnitType, UnitDefinitionBase)
		Application.StartReportGroup("Resolving template units")
		Try
			For Each templateItem As TemplateItemBase In m_Items
				If Not templateItem.IsValid Then Continue For
				Dim unit As UnitDefinitionBase = Nothing
				If TypeOf templateItem Is SetUnits Then
					Dim unitItem As SetUnits = DirectCast(templateItem, SetUnits)
					If Not String.IsNullOrEmpty(unitItem.TemplateValue) Then
						' Unlike the model side, monetary template values also go through the unit
						' lookup, so an unrecognised currency is reported and skipped here.
						unit = Application.UnitUtility.GetUnitDefinition(unitItem.TemplateValue)
						If unit Is Nothing Then
							Application.ReportError($"Unsupported unit for {unitItem.UnitType.ToString()}: {unitItem.TemplateValue}")
						Else
							templateUnits.Add(unitItem.UnitType, unit)
						End If

					End If
				End If
			Next
		Catch ex As Exception
			Application.ReportError($"Resolving template units failed with the following message: {ex.Message}")
		End Try
		Application.EndReportGroup()
		Return templateUnits
	End Function

	''' <summary>
	''' Keeps items that are of type T, valid and not yet marked handled, in their original order;
	''' an empty list is returned when nothing matches.
	''' </summary>
	Private Function GetValidTemplateItems(Of T As TemplateItemBase)() As List(Of T)
		Dim result = New List(Of T)
		For Each templateItem As TemplateItemBase In m_Items
			If TypeOf templateItem Is T _
				AndAlso templateItem.IsValid AndAlso Not templateItem.IsAlreadyHandled Then
				result.Add(DirectCast(templateItem, T))
			End If
		Next
		Return result
	End Function

#End Region

#Region "Apply Template To Settings"

	''' <summary>
	''' Applies the template to settings.
	''' </summary>
	''' <param name="modelView">Model.</param>
	Public Sub ApplyToSettings(modelView As ModelView)
		' Stays the same for the three sections below; itemLabel is changed before each one so the
		' report groups and error messages name the section being applied.
		Dim sectionLabel = "Settings"
		Try
			Dim itemLabel = "Application Configuration (Advanced)"
			Application.StartReportGroup($"Applying template section - {sectionLabel} / {itemLabel}")
			Try
				For Each templateItem As TemplateItemBase In m_Items
					If Not templateItem.IsValid Then Continue For
					If TypeOf templateItem Is ApplicationConfiguration Then
						Dim configItem = DirectCast(templateItem, ApplicationConfiguration)
						' Each valid configuration item is passed to the broker as a key/value
						' pair in template order.
						Broker.ApplicationRuntimeConfigurations.Add(configItem.Key, configItem.Value)
					End If
				Next
			Catch ex As Exception
				Application.ReportError($"Applying template section - {sectionLabel} / {itemLabel} failed with the following message: {ex.Message}")
			End Try
			Application.EndReportGroup()

			itemLabel = "Model Author and License"
			Application.StartReportGroup($"Applying template section - {sectionLabel} / {itemLabel}")
			Try
				For Each templateItem As TemplateItemBase In m_Items
					If Not templateItem.IsValid Then Continue For
					If TypeOf templateItem Is ModelAuthor Then
						Dim authorItem = DirectCast(templateItem, ModelAuthor)
						If _copyrightInfo Is Nothing Then
							_copyrightInfo = New CopyrightInfo(modelView.Model)
							_copyrightInfo.Load()
						End If
						' Keys without a matching Case are ignored silently; when a key repeats,
						' the later item's value wins because items are applied in order.
						Select Case authorItem.Key
							Case TemplateSection.ModelAuthor.Keys.AuthorName : _copyrightInfo.SetItem("author", authorItem.Value)
							Case TemplateSection.ModelAuthor.Keys.AuthorAddress : _copyrightInfo.SetItem("author address", authorItem.Value)
							Case TemplateSection.ModelAuthor.Keys.AuthorEmail : _copyrightInfo.SetItem("author email", authorItem.Value)
							Case TemplateSection.ModelAuthor.Keys.AuthorPhone : _copyrightInfo.SetItem("author phone", authorItem.Value)
						End Select
					End If
					If TypeOf templateItem Is ModelLicense Then
						Dim licenseItem = DirectCast(templateItem, ModelLicense)
						If _copyrightInfo Is Nothing Then
							_copyrightInfo = New CopyrightInfo(modelView.Model)
							_copyrightInfo.Load()
						End If
						Select Case licenseItem.Key
							Case TemplateSection.ModelLicense.Keys.AuthorizedUses _
								: _copyrightInfo.SetItem("authorized uses", licenseItem.Value)
							Case TemplateSection.ModelLicense.Keys.AuthorizedUseContext _
								: _copyrightInfo.SetItem("authorized use context", licenseItem.Value)
							Case TemplateSection.ModelLicense.Keys.AuthorizedUsers _
								: _copyrightInfo.SetItem("authorized users", licenseItem.Value)
							Case TemplateSection.ModelLicense.Keys.Contract _
								: _copyrightInfo.SetItem("contract", licenseItem.Value)
							Case TemplateSection.ModelLicense.Keys.ValidityPeriod _
								: _copyrightInfo.SetItem("validity period", licenseItem.Value)
						End Select
					End If
				Next
				' Nothing is committed when the template has no author or license items in this or
				' an earlier call.
				If _copyrightInfo IsNot Nothing Then
					' Remembers whether events were already suspended so that this code resumes
					' only what it suspended itself and leaves an outer suspension in place.
					Dim suspendedEvents = False
					If _copyrightInfo.Model.IsSuspendedEvents Then
						suspendedEvents = True
					Else
						_copyrightInfo.Model.SuspendEvents(False)
					End If
					' A failure here skips ResumeEvents, and the catch below only reports the
					' error.
					_copyrightInfo.Commit(False)
					If Not suspendedEvents Then _copyrightInfo.Model.ResumeEvents()

				End If
			Catch ex As Exception
				Application.ReportError($"Applying template section - {sectionLabel} / {itemLabel} failed with the following message: {ex.Message}")
			End Try
			Application.EndReportGroup()

			itemLabel = "IFC Export Settings"
			Application.StartReportGroup($"Applying template section - {sectionLabel} / {itemLabel}")
			Try
				For Each templateItem As TemplateItemBase In m_Items
					If Not templateItem.IsValid Then Continue For
					If TypeOf templateItem Is IfcFileMark Then
						' When several file mark items are valid, the last one in template order
						' sets the value.
						Settings.IfcFileMark = DirectCast(templateItem, IfcFileMark).Value
					End If
					If TypeOf templateItem Is IfcExportSetting Then
						Dim settingItem = DirectCast(templateItem, IfcExportSetting)
						' Each known key is turned into the option identifier string that
						' SetIfcExportOption expects; unknown keys are ignored, and a repeated key
						' keeps the last value.
						Select Case settingItem.Key
							Case TemplateSection.IfcExportSettings.Keys.ExportSpaceBoundaries _
								: Settings.SetIfcExportOption("1", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportWallToWallConnections _
								: Settings.SetIfcExportOption("2", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportGrids _
								: Settings.SetIfcExportOption("12", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalMaterials _
								: Settings.SetIfcExportOption("3", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalClassifications _
								: Settings.SetIfcExportOption("4", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalLayerAssignments _
								: Settings.SetIfcExportOption("5", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalGroups _
								: Settings.SetIfcExportOption("15", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalSystems _
								: Settings.SetIfcExportOption("13", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalZones _
								: Settings.SetIfcExportOption("14", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalElectricalCircuits _
								: Settings.SetIfcExportOption("16", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportOriginalProperties _
								: Settings.SetIfcExportOption("6", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportColorsOf3dObjects _
								: Settings.SetIfcExportOption("7", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExportLegacyColorsOf3dObjects _
								: Settings.SetIfcExportOption("11", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.Export3dObjectsWithNoOrInvalidGeometry _
								: Settings.SetIfcExportOption("8", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExcludeOpeningsOfExcluded3dObjects _
								: Settings.SetIfcExportOption("9", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ExcludeAllOpenings _
								: Settings.SetIfcExportOption("10", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.OptimizeSharedGeometries _
								: Settings.SetIfcExportOption("18", settingItem.Value)
							Case TemplateSection.IfcExportSettings.Keys.ModelInfo _
								: Settings.SetIfcExportOption("19", settingItem.Value)
						End Select

					End If
				Next
			Catch ex As Exception
				Application.ReportError($"Applying template section - {sectionLabel} / {itemLabel} failed with the following message: {ex.Message}")
			End Try
			Application.EndReportGroup()

		Catch ex As Exception
			' Reached only when an error escapes the section handlers above, such as one raised
			' while a report group is being opened or closed.
			Application.ReportError(String.Format("Applying template section - {0} / {1} failed with the following message: {1}", sectionLabel, ex.Message))
		End Try

	End Sub

#End Region

End Class
