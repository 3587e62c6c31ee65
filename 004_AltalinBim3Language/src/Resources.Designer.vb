Option Strict On
Option Explicit On

Imports System


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class Resources
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Altalin.Bim3.Language.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Public Shared ReadOnly Property AccessRights() As String
        Get
            Return ResourceManager.GetString("AccessRights", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Address() As String
        Get
            Return ResourceManager.GetString("Address", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Apply() As String
        Get
            Return ResourceManager.GetString("Apply", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property AreYouSure() As String
        Get
            Return ResourceManager.GetString("AreYouSure", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ArgumentExceptionInvalidIdentityKey() As String
        Get
            Return ResourceManager.GetString("ArgumentExceptionInvalidIdentityKey", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ArgumentExceptionModelNotFound() As String
        Get
            Return ResourceManager.GetString("ArgumentExceptionModelNotFound", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ArgumentExceptionTableMissingIdentity() As String
        Get
            Return ResourceManager.GetString("ArgumentExceptionTableMissingIdentity", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ArgumentNullExceptionConnectionRequired() As String
        Get
            Return ResourceManager.GetString("ArgumentNullExceptionConnectionRequired", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ArgumentNullExceptionModelViewRequired() As String
        Get
            Return ResourceManager.GetString("ArgumentNullExceptionModelViewRequired", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Automation() As String
        Get
            Return ResourceManager.GetString("Automation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Bim3Calculation() As String
        Get
            Return ResourceManager.GetString("Bim3Calculation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Bim3Manager() As String
        Get
            Return ResourceManager.GetString("Bim3Manager", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Bim3Production() As String
        Get
            Return ResourceManager.GetString("Bim3Production", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BimError() As String
        Get
            Return ResourceManager.GetString("BimError", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BimWarning() As String
        Get
            Return ResourceManager.GetString("BimWarning", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Browse() As String
        Get
            Return ResourceManager.GetString("Browse", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BrowseTemplate() As String
        Get
            Return ResourceManager.GetString("BrowseTemplate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BuildingElement() As String
        Get
            Return ResourceManager.GetString("BuildingElement", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BuildingElementCannotBeExported() As String
        Get
            Return ResourceManager.GetString("BuildingElementCannotBeExported", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BuildingElementCount() As String
        Get
            Return ResourceManager.GetString("BuildingElementCount", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BuildingElements() As String
        Get
            Return ResourceManager.GetString("BuildingElements", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BuildingType() As String
        Get
            Return ResourceManager.GetString("BuildingType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Calculation() As String
        Get
            Return ResourceManager.GetString("Calculation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Cancel() As String
        Get
            Return ResourceManager.GetString("Cancel", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ChangeEstimate() As String
        Get
            Return ResourceManager.GetString("ChangeEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ChildComponent() As String
        Get
            Return ResourceManager.GetString("ChildComponent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ChildComponentMissing() As String
        Get
            Return ResourceManager.GetString("ChildComponentMissing", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ChildComponents() As String
        Get
            Return ResourceManager.GetString("ChildComponents", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ClassBim3() As String
        Get
            Return ResourceManager.GetString("ClassBim3", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ClassificationSystem() As String
        Get
            Return ResourceManager.GetString("ClassificationSystem", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Code() As String
        Get
            Return ResourceManager.GetString("Code", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Columns() As String
        Get
            Return ResourceManager.GetString("Columns", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Component() As String
        Get
            Return ResourceManager.GetString("Component", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ComponentCannotBeExported() As String
        Get
            Return ResourceManager.GetString("ComponentCannotBeExported", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ComponentCount() As String
        Get
            Return ResourceManager.GetString("ComponentCount", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Components() As String
        Get
            Return ResourceManager.GetString("Components", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Connected() As String
        Get
            Return ResourceManager.GetString("Connected", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConnectionInformationIsInvalid() As String
        Get
            Return ResourceManager.GetString("ConnectionInformationIsInvalid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConnectionStatusFormat() As String
        Get
            Return ResourceManager.GetString("ConnectionStatusFormat", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConnectToEstimate() As String
        Get
            Return ResourceManager.GetString("ConnectToEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstructionAssemblyInfo() As String
        Get
            Return ResourceManager.GetString("ConstructionAssemblyInfo", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstructionEndDate() As String
        Get
            Return ResourceManager.GetString("ConstructionEndDate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstructionRecipeInfo() As String
        Get
            Return ResourceManager.GetString("ConstructionRecipeInfo", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstructionStartDate() As String
        Get
            Return ResourceManager.GetString("ConstructionStartDate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Cost() As String
        Get
            Return ResourceManager.GetString("Cost", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CostEstimate() As String
        Get
            Return ResourceManager.GetString("CostEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotClearQuantities() As String
        Get
            Return ResourceManager.GetString("CouldNotClearQuantities", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotPublishByLocation() As String
        Get
            Return ResourceManager.GetString("CouldNotPublishByLocation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotReadAssemblyTemplates() As String
        Get
            Return ResourceManager.GetString("CouldNotReadAssemblyTemplates", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotReadChildComponents() As String
        Get
            Return ResourceManager.GetString("CouldNotReadChildComponents", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotReadComponents() As String
        Get
            Return ResourceManager.GetString("CouldNotReadComponents", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotRefreshRecipes() As String
        Get
            Return ResourceManager.GetString("CouldNotRefreshRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotResetProfile() As String
        Get
            Return ResourceManager.GetString("CouldNotResetProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotResolveDefaultQuantity() As String
        Get
            Return ResourceManager.GetString("CouldNotResolveDefaultQuantity", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CouldNotWriteQuantities() As String
        Get
            Return ResourceManager.GetString("CouldNotWriteQuantities", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CountOfPublishedRecipes() As String
        Get
            Return ResourceManager.GetString("CountOfPublishedRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Country() As String
        Get
            Return ResourceManager.GetString("Country", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CreationDate() As String
        Get
            Return ResourceManager.GetString("CreationDate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DeletedAssemblies() As String
        Get
            Return ResourceManager.GetString("DeletedAssemblies", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Description() As String
        Get
            Return ResourceManager.GetString("Description", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DescriptionForProject() As String
        Get
            Return ResourceManager.GetString("DescriptionForProject", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Disconnected() As String
        Get
            Return ResourceManager.GetString("Disconnected", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Done() As String
        Get
            Return ResourceManager.GetString("Done", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DoYouWantToConnectTheModelToAnotherEstimate() As String
        Get
            Return ResourceManager.GetString("DoYouWantToConnectTheModelToAnotherEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DoYouWantToReleaseTheLicense() As String
        Get
            Return ResourceManager.GetString("DoYouWantToReleaseTheLicense", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DoYouWantToReloadTasks() As String
        Get
            Return ResourceManager.GetString("DoYouWantToReloadTasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DragColumnHereToGroupBy() As String
        Get
            Return ResourceManager.GetString("DragColumnHereToGroupBy", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ErrorDescription() As String
        Get
            Return ResourceManager.GetString("ErrorDescription", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ErrorDetails() As String
        Get
            Return ResourceManager.GetString("ErrorDetails", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ErrorSource() As String
        Get
            Return ResourceManager.GetString("ErrorSource", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ExportingLinkingRulesToFileFailed() As String
        Get
            Return ResourceManager.GetString("ExportingLinkingRulesToFileFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ExportLinkingRules() As String
        Get
            Return ResourceManager.GetString("ExportLinkingRules", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Failed() As String
        Get
            Return ResourceManager.GetString("Failed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property GroupNameIsAlreadyInUse() As String
        Get
            Return ResourceManager.GetString("GroupNameIsAlreadyInUse", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HasBuildingElements() As String
        Get
            Return ResourceManager.GetString("HasBuildingElements", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HasComponents() As String
        Get
            Return ResourceManager.GetString("HasComponents", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HasDescription() As String
        Get
            Return ResourceManager.GetString("HasDescription", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HasItems() As String
        Get
            Return ResourceManager.GetString("HasItems", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HasUniqueCodes() As String
        Get
            Return ResourceManager.GetString("HasUniqueCodes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HideComponentTab() As String
        Get
            Return ResourceManager.GetString("HideComponentTab", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HideDisabledProjects() As String
        Get
            Return ResourceManager.GetString("HideDisabledProjects", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IllegalLinkingOperation() As String
        Get
            Return ResourceManager.GetString("IllegalLinkingOperation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ImportingLinkingRulesFromFileFailed() As String
        Get
            Return ResourceManager.GetString("ImportingLinkingRulesFromFileFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ImportLinkingRules() As String
        Get
            Return ResourceManager.GetString("ImportLinkingRules", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IndexOutOfRangeExceptionModelQuantityFieldNotFound() As String
        Get
            Return ResourceManager.GetString("IndexOutOfRangeExceptionModelQuantityFieldNotFound", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IntegrationServiceApplication() As String
        Get
            Return ResourceManager.GetString("IntegrationServiceApplication", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property InvalidLogonCredentials() As String
        Get
            Return ResourceManager.GetString("InvalidLogonCredentials", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property InvalidOperatioExceptionProfile() As String
        Get
            Return ResourceManager.GetString("InvalidOperatioExceptionProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property InvalidOperationExceptionConnectionFailed() As String
        Get
            Return ResourceManager.GetString("InvalidOperationExceptionConnectionFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property InvalidOperationExceptionCouldNotDetermineQuantityField() As String
        Get
            Return ResourceManager.GetString("InvalidOperationExceptionCouldNotDetermineQuantityField", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property InvalidOperationExceptionModelLocationsNotParsed() As String
        Get
            Return ResourceManager.GetString("InvalidOperationExceptionModelLocationsNotParsed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IsActive() As String
        Get
            Return ResourceManager.GetString("IsActive", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ItemCount() As String
        Get
            Return ResourceManager.GetString("ItemCount", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Linking() As String
        Get
            Return ResourceManager.GetString("Linking", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LinkingSummaryDisplayFormat() As String
        Get
            Return ResourceManager.GetString("LinkingSummaryDisplayFormat", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Location() As String
        Get
            Return ResourceManager.GetString("Location", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LocationMapping() As String
        Get
            Return ResourceManager.GetString("LocationMapping", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LocationMappingMissing() As String
        Get
            Return ResourceManager.GetString("LocationMappingMissing", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LocationMappingMustBeDefined() As String
        Get
            Return ResourceManager.GetString("LocationMappingMustBeDefined", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LocationMappings() As String
        Get
            Return ResourceManager.GetString("LocationMappings", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Locations() As String
        Get
            Return ResourceManager.GetString("Locations", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LoginToServiceFailed() As String
        Get
            Return ResourceManager.GetString("LoginToServiceFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ManageUserLayoutSettings() As String
        Get
            Return ResourceManager.GetString("ManageUserLayoutSettings", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingBuildingElements() As String
        Get
            Return ResourceManager.GetString("MissingBuildingElements", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingClassificationSystem() As String
        Get
            Return ResourceManager.GetString("MissingClassificationSystem", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingCode() As String
        Get
            Return ResourceManager.GetString("MissingCode", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingComponents() As String
        Get
            Return ResourceManager.GetString("MissingComponents", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingItems() As String
        Get
            Return ResourceManager.GetString("MissingItems", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingModelLocationDefinitions() As String
        Get
            Return ResourceManager.GetString("MissingModelLocationDefinitions", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MissingUnit() As String
        Get
            Return ResourceManager.GetString("MissingUnit", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Modify() As String
        Get
            Return ResourceManager.GetString("Modify", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NA() As String
        Get
            Return ResourceManager.GetString("NA", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Name() As String
        Get
            Return ResourceManager.GetString("Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NameOfTheGroup() As String
        Get
            Return ResourceManager.GetString("NameOfTheGroup", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NewAssemblies() As String
        Get
            Return ResourceManager.GetString("NewAssemblies", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NewConstructionRecipeToBeCreated() As String
        Get
            Return ResourceManager.GetString("NewConstructionRecipeToBeCreated", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NewQuantityTakeOffGroup() As String
        Get
            Return ResourceManager.GetString("NewQuantityTakeOffGroup", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NewRecipesSynchronizationFailed() As String
        Get
            Return ResourceManager.GetString("NewRecipesSynchronizationFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoBim3LicenseWasFoundStoredInTheSystem() As String
        Get
            Return ResourceManager.GetString("NoBim3LicenseWasFoundStoredInTheSystem", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoCurrentCalculation() As String
        Get
            Return ResourceManager.GetString("NoCurrentCalculation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoCurrentServerConnection() As String
        Get
            Return ResourceManager.GetString("NoCurrentServerConnection", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoFalse() As String
        Get
            Return ResourceManager.GetString("NoFalse", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoProjectCalculationSelected() As String
        Get
            Return ResourceManager.GetString("NoProjectCalculationSelected", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NotActiveProject() As String
        Get
            Return ResourceManager.GetString("NotActiveProject", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NothingSelected() As String
        Get
            Return ResourceManager.GetString("NothingSelected", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NotImplementedExceptionUnexpectedReportEvent() As String
        Get
            Return ResourceManager.GetString("NotImplementedExceptionUnexpectedReportEvent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NotImplementedExceptionUnexpectedType() As String
        Get
            Return ResourceManager.GetString("NotImplementedExceptionUnexpectedType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NotSelected() As String
        Get
            Return ResourceManager.GetString("NotSelected", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NoUniqueCodes() As String
        Get
            Return ResourceManager.GetString("NoUniqueCodes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Number() As String
        Get
            Return ResourceManager.GetString("Number", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ObjectGroups() As String
        Get
            Return ResourceManager.GetString("ObjectGroups", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Objects() As String
        Get
            Return ResourceManager.GetString("Objects", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ObjectTypes() As String
        Get
            Return ResourceManager.GetString("ObjectTypes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Offline() As String
        Get
            Return ResourceManager.GetString("Offline", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OnlyReadAccess() As String
        Get
            Return ResourceManager.GetString("OnlyReadAccess", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OnlyTheLinkingWillBeRemoved() As String
        Get
            Return ResourceManager.GetString("OnlyTheLinkingWillBeRemoved", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OpenSchedulingProfile() As String
        Get
            Return ResourceManager.GetString("OpenSchedulingProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OperationBlockedDueToDuplicateSourceQuantity() As String
        Get
            Return ResourceManager.GetString("OperationBlockedDueToDuplicateSourceQuantity", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OperationBlockedDueToDuplicateTargetQuantity() As String
        Get
            Return ResourceManager.GetString("OperationBlockedDueToDuplicateTargetQuantity", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PleaseAddCodeForNewItem() As String
        Get
            Return ResourceManager.GetString("PleaseAddCodeForNewItem", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PleaseCheckLogonCredentials() As String
        Get
            Return ResourceManager.GetString("PleaseCheckLogonCredentials", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PleaseSelectActiveProjectAndTryAgain() As String
        Get
            Return ResourceManager.GetString("PleaseSelectActiveProjectAndTryAgain", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PleaseSelectUnitForNewItem() As String
        Get
            Return ResourceManager.GetString("PleaseSelectUnitForNewItem", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PleaseSynchronizeAndReview() As String
        Get
            Return ResourceManager.GetString("PleaseSynchronizeAndReview", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PossibleProblemsWithGeometry() As String
        Get
            Return ResourceManager.GetString("PossibleProblemsWithGeometry", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property PostalCode() As String
        Get
            Return ResourceManager.GetString("PostalCode", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Profile() As String
        Get
            Return ResourceManager.GetString("Profile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectDescription() As String
        Get
            Return ResourceManager.GetString("ProjectDescription", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectDisabledBecause() As String
        Get
            Return ResourceManager.GetString("ProjectDisabledBecause", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectGroup() As String
        Get
            Return ResourceManager.GetString("ProjectGroup", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Projects() As String
        Get
            Return ResourceManager.GetString("Projects", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectSelection() As String
        Get
            Return ResourceManager.GetString("ProjectSelection", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectType() As String
        Get
            Return ResourceManager.GetString("ProjectType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property QtoGroupDefaultName() As String
        Get
            Return ResourceManager.GetString("QtoGroupDefaultName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property QuantitiesMayBeCorrupted() As String
        Get
            Return ResourceManager.GetString("QuantitiesMayBeCorrupted", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quantity() As String
        Get
            Return ResourceManager.GetString("Quantity", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property QuantityCalculation() As String
        Get
            Return ResourceManager.GetString("QuantityCalculation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property QuantityTakeoff() As String
        Get
            Return ResourceManager.GetString("QuantityTakeoff", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property QuantityTakeoffGroups() As String
        Get
            Return ResourceManager.GetString("QuantityTakeoffGroups", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RecipesUpdatedSuccessfully() As String
        Get
            Return ResourceManager.GetString("RecipesUpdatedSuccessfully", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RecipesWereWritten() As String
        Get
            Return ResourceManager.GetString("RecipesWereWritten", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RecipesWillBePublished() As String
        Get
            Return ResourceManager.GetString("RecipesWillBePublished", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ReleaseLicense() As String
        Get
            Return ResourceManager.GetString("ReleaseLicense", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ResetAssemblies() As String
        Get
            Return ResourceManager.GetString("ResetAssemblies", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ResetColumns() As String
        Get
            Return ResourceManager.GetString("ResetColumns", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ResetLayout() As String
        Get
            Return ResourceManager.GetString("ResetLayout", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SelectCostEstimate() As String
        Get
            Return ResourceManager.GetString("SelectCostEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceConnectionCouldNotBeEstablished() As String
        Get
            Return ResourceManager.GetString("ServiceConnectionCouldNotBeEstablished", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceConnectionFailed() As String
        Get
            Return ResourceManager.GetString("ServiceConnectionFailed", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceConnectionMissing() As String
        Get
            Return ResourceManager.GetString("ServiceConnectionMissing", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceConnectionSucceeded() As String
        Get
            Return ResourceManager.GetString("ServiceConnectionSucceeded", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceCouldNotCreateRecipes() As String
        Get
            Return ResourceManager.GetString("ServiceCouldNotCreateRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceHasPendingChanges() As String
        Get
            Return ResourceManager.GetString("ServiceHasPendingChanges", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceNotFound() As String
        Get
            Return ResourceManager.GetString("ServiceNotFound", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceNotInSyncCreatingNewRecipes() As String
        Get
            Return ResourceManager.GetString("ServiceNotInSyncCreatingNewRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceNotResponding() As String
        Get
            Return ResourceManager.GetString("ServiceNotResponding", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ServiceVersion() As String
        Get
            Return ResourceManager.GetString("ServiceVersion", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Settings() As String
        Get
            Return ResourceManager.GetString("Settings", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ShowComponentTab() As String
        Get
            Return ResourceManager.GetString("ShowComponentTab", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ShowInactiveProjects() As String
        Get
            Return ResourceManager.GetString("ShowInactiveProjects", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SimpleBimTemplateXml() As String
        Get
            Return ResourceManager.GetString("SimpleBimTemplateXml", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SubTask() As String
        Get
            Return ResourceManager.GetString("SubTask", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SwitchToBim3CalculationProfile() As String
        Get
            Return ResourceManager.GetString("SwitchToBim3CalculationProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SwitchToBim3ManagerProfile() As String
        Get
            Return ResourceManager.GetString("SwitchToBim3ManagerProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SwitchToBim3ProductionProfile() As String
        Get
            Return ResourceManager.GetString("SwitchToBim3ProductionProfile", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Talo2000() As String
        Get
            Return ResourceManager.GetString("Talo2000", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Talo80() As String
        Get
            Return ResourceManager.GetString("Talo80", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Task() As String
        Get
            Return ResourceManager.GetString("Task", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Tasks() As String
        Get
            Return ResourceManager.GetString("Tasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TenderDate() As String
        Get
            Return ResourceManager.GetString("TenderDate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ToggleVisibilityOfTheComponentTab() As String
        Get
            Return ResourceManager.GetString("ToggleVisibilityOfTheComponentTab", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipAssembly() As String
        Get
            Return ResourceManager.GetString("TooltipAssembly", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipBrowseTemplate() As String
        Get
            Return ResourceManager.GetString("TooltipBrowseTemplate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipChangeEstimate() As String
        Get
            Return ResourceManager.GetString("TooltipChangeEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipComponent() As String
        Get
            Return ResourceManager.GetString("TooltipComponent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ToolTipConnectToEstimate() As String
        Get
            Return ResourceManager.GetString("ToolTipConnectToEstimate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipConstructionTasks() As String
        Get
            Return ResourceManager.GetString("TooltipConstructionTasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipCostOfComponent() As String
        Get
            Return ResourceManager.GetString("TooltipCostOfComponent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipDescriptionOfAssembly() As String
        Get
            Return ResourceManager.GetString("TooltipDescriptionOfAssembly", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipDescriptionOfComponent() As String
        Get
            Return ResourceManager.GetString("TooltipDescriptionOfComponent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipLocation() As String
        Get
            Return ResourceManager.GetString("TooltipLocation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipLocationMapping() As String
        Get
            Return ResourceManager.GetString("TooltipLocationMapping", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipResetLayout() As String
        Get
            Return ResourceManager.GetString("TooltipResetLayout", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipSchedule() As String
        Get
            Return ResourceManager.GetString("TooltipSchedule", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipTask() As String
        Get
            Return ResourceManager.GetString("TooltipTask", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipTasks() As String
        Get
            Return ResourceManager.GetString("TooltipTasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipTotalCostOfAssembly() As String
        Get
            Return ResourceManager.GetString("TooltipTotalCostOfAssembly", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipTotalCostOfComponent() As String
        Get
            Return ResourceManager.GetString("TooltipTotalCostOfComponent", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipUnitCostOfAssembly() As String
        Get
            Return ResourceManager.GetString("TooltipUnitCostOfAssembly", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipUpdateRecipes() As String
        Get
            Return ResourceManager.GetString("TooltipUpdateRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipUpdateTasks() As String
        Get
            Return ResourceManager.GetString("TooltipUpdateTasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipWriteByLocation() As String
        Get
            Return ResourceManager.GetString("TooltipWriteByLocation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TooltipWriteRecipes() As String
        Get
            Return ResourceManager.GetString("TooltipWriteRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Total() As String
        Get
            Return ResourceManager.GetString("Total", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property TotalPrice() As String
        Get
            Return ResourceManager.GetString("TotalPrice", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Town() As String
        Get
            Return ResourceManager.GetString("Town", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UnableToLogonWithGivenCredentials() As String
        Get
            Return ResourceManager.GetString("UnableToLogonWithGivenCredentials", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UnexpectedError() As String
        Get
            Return ResourceManager.GetString("UnexpectedError", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Unit() As String
        Get
            Return ResourceManager.GetString("Unit", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UnitPrice() As String
        Get
            Return ResourceManager.GetString("UnitPrice", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UpdateRecipes() As String
        Get
            Return ResourceManager.GetString("UpdateRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UpdateTasks() As String
        Get
            Return ResourceManager.GetString("UpdateTasks", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UserSettings() As String
        Get
            Return ResourceManager.GetString("UserSettings", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ValidatorNotInitialized() As String
        Get
            Return ResourceManager.GetString("ValidatorNotInitialized", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Version() As String
        Get
            Return ResourceManager.GetString("Version", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property WriteByLocation() As String
        Get
            Return ResourceManager.GetString("WriteByLocation", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property WriteRecipes() As String
        Get
            Return ResourceManager.GetString("WriteRecipes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property YesTrue() As String
        Get
            Return ResourceManager.GetString("YesTrue", resourceCulture)
        End Get
    End Property
End Class
