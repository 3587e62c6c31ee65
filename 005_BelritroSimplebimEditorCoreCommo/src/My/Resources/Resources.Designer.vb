Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Belritro.Simplebim.Editor.Core.Common.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property _OBJECT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_OBJECT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AdHocContent() As String
            Get
                Return ResourceManager.GetString("AdHocContent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllValidatedPropertiesForGroupX0Passed() As String
            Get
                Return ResourceManager.GetString("AllValidatedPropertiesForGroupX0Passed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllValidatedPropertiesForObjectClassPassed() As String
            Get
                Return ResourceManager.GetString("AllValidatedPropertiesForObjectClassPassed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CONTAINER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CONTAINER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CONTAINER_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CONTAINER_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DerivedProperties() As String
            Get
                Return ResourceManager.GetString("DerivedProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirectProperties() As String
            Get
                Return ResourceManager.GetString("DirectProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Empty_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empty_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EmptyValuesAreNotAllowed() As String
            Get
                Return ResourceManager.GetString("EmptyValuesAreNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmptyValuesAreNotAllowedMessage() As String
            Get
                Return ResourceManager.GetString("EmptyValuesAreNotAllowedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FAIL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FAIL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FAIL_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FAIL_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_CATEGORY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_CATEGORY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_CATEGORY_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_CATEGORY_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_CONTAINER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_CONTAINER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_CONTAINER_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_CONTAINER_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_ADD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_ADD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_manual_add_filter_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("group_manual_add_filter_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_ADD_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_ADD_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_manual_filter_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("group_manual_filter_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_REMOVE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_REMOVE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_manual_remove_filter_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("group_manual_remove_filter_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_REMOVE_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_REMOVE_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_SET() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_SET", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_SET_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_SET_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_MANUAL_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_MANUAL_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_rulebased_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("group_rulebased_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_rulebased_filter_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("group_rulebased_filter_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_UNGROUPED() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_UNGROUPED", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GROUP_UNGROUPED_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GROUP_UNGROUPED_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyGroupCategory() As String
            Get
                Return ResourceManager.GetString("GroupPropertyGroupCategory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyGroupName() As String
            Get
                Return ResourceManager.GetString("GroupPropertyGroupName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyGroupObjectCount() As String
            Get
                Return ResourceManager.GetString("GroupPropertyGroupObjectCount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyHasInvalidValue() As String
            Get
                Return ResourceManager.GetString("GroupPropertyHasInvalidValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyHasInvalidValueMessage() As String
            Get
                Return ResourceManager.GetString("GroupPropertyHasInvalidValueMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyHasValidValue() As String
            Get
                Return ResourceManager.GetString("GroupPropertyHasValidValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyHasValidValueMessage() As String
            Get
                Return ResourceManager.GetString("GroupPropertyHasValidValueMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupPropertyInvalid() As String
            Get
                Return ResourceManager.GetString("GroupPropertyInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidValue() As String
            Get
                Return ResourceManager.GetString("InvalidValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidValueMessage() As String
            Get
                Return ResourceManager.GetString("InvalidValueMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaterialProperties() As String
            Get
                Return ResourceManager.GetString("MaterialProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotRequiredPropertyIncluded() As String
            Get
                Return ResourceManager.GetString("NotRequiredPropertyIncluded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotRequiredPropertyIncludedMessage() As String
            Get
                Return ResourceManager.GetString("NotRequiredPropertyIncludedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoValidationForNonEmptyNonTextGroupPropert() As String
            Get
                Return ResourceManager.GetString("NoValidationForNonEmptyNonTextGroupPropert", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoValidationForValuesOnNonRequiredProperti() As String
            Get
                Return ResourceManager.GetString("NoValidationForValuesOnNonRequiredProperti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OBJECT_FOLDER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OBJECT_FOLDER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OBJECT_FOLDER_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OBJECT_FOLDER_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OBJECT_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OBJECT_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ObjectClassHasNoObjects() As String
            Get
                Return ResourceManager.GetString("ObjectClassHasNoObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectClassHasNoObjectsMessage() As String
            Get
                Return ResourceManager.GetString("ObjectClassHasNoObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectClassHasObjects() As String
            Get
                Return ResourceManager.GetString("ObjectClassHasObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectClassHasObjectsMessage() As String
            Get
                Return ResourceManager.GetString("ObjectClassHasObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectGroupHasNoObjects() As String
            Get
                Return ResourceManager.GetString("ObjectGroupHasNoObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectGroupHasNoObjectsMessage() As String
            Get
                Return ResourceManager.GetString("ObjectGroupHasNoObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectGroupHasObjects() As String
            Get
                Return ResourceManager.GetString("ObjectGroupHasObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectGroupHasObjectsMessage() As String
            Get
                Return ResourceManager.GetString("ObjectGroupHasObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OtherProperties() As String
            Get
                Return ResourceManager.GetString("OtherProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PASS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PASS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PASS_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PASS_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PropertiesFailed() As String
            Get
                Return ResourceManager.GetString("PropertiesFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesHaveWarnings() As String
            Get
                Return ResourceManager.GetString("PropertiesHaveWarnings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesOfObjectClassXFailed() As String
            Get
                Return ResourceManager.GetString("PropertiesOfObjectClassXFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesOfObjectGroupXFailed() As String
            Get
                Return ResourceManager.GetString("PropertiesOfObjectGroupXFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesOfObjectGroupXHaveWarnings() As String
            Get
                Return ResourceManager.GetString("PropertiesOfObjectGroupXHaveWarnings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesOfXHaveWarnings() As String
            Get
                Return ResourceManager.GetString("PropertiesOfXHaveWarnings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertiesPassed() As String
            Get
                Return ResourceManager.GetString("PropertiesPassed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasEmptyValues() As String
            Get
                Return ResourceManager.GetString("PropertyHasEmptyValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasEmptyValuesMessage() As String
            Get
                Return ResourceManager.GetString("PropertyHasEmptyValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasInvalidValues() As String
            Get
                Return ResourceManager.GetString("PropertyHasInvalidValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasInvalidValuesMessage() As String
            Get
                Return ResourceManager.GetString("PropertyHasInvalidValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasOnlyValidValues() As String
            Get
                Return ResourceManager.GetString("PropertyHasOnlyValidValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyHasOnlyValidValuesMessage() As String
            Get
                Return ResourceManager.GetString("PropertyHasOnlyValidValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeAreaMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeAreaMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeDate() As String
            Get
                Return ResourceManager.GetString("PropTypeDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeDateTime() As String
            Get
                Return ResourceManager.GetString("PropTypeDateTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeDecimalNumber() As String
            Get
                Return ResourceManager.GetString("PropTypeDecimalNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeLengthMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeLengthMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeLogical() As String
            Get
                Return ResourceManager.GetString("PropTypeLogical", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeMassMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeMassMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeMeasureValue() As String
            Get
                Return ResourceManager.GetString("PropTypeMeasureValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeNumeric() As String
            Get
                Return ResourceManager.GetString("PropTypeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeNumericFloatingPoint() As String
            Get
                Return ResourceManager.GetString("PropTypeNumericFloatingPoint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeNumericWholeNumber() As String
            Get
                Return ResourceManager.GetString("PropTypeNumericWholeNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypePowerMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypePowerMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeReference() As String
            Get
                Return ResourceManager.GetString("PropTypeReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeReferencedBy() As String
            Get
                Return ResourceManager.GetString("PropTypeReferencedBy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeTemperatureMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeTemperatureMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeText() As String
            Get
                Return ResourceManager.GetString("PropTypeText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeThermalTransmittanceMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeThermalTransmittanceMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeTimeMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeTimeMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeTimeOfDay() As String
            Get
                Return ResourceManager.GetString("PropTypeTimeOfDay", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeUnknown() As String
            Get
                Return ResourceManager.GetString("PropTypeUnknown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeVolumeMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeVolumeMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeVolumetricFlowrateMeasure() As String
            Get
                Return ResourceManager.GetString("PropTypeVolumetricFlowrateMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeWholeNumber() As String
            Get
                Return ResourceManager.GetString("PropTypeWholeNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropTypeYesNo() As String
            Get
                Return ResourceManager.GetString("PropTypeYesNo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredGroupPropertyHasValue() As String
            Get
                Return ResourceManager.GetString("RequiredGroupPropertyHasValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredGroupPropertyHasValueMessage() As String
            Get
                Return ResourceManager.GetString("RequiredGroupPropertyHasValueMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredGroupPropertyIsEmpty() As String
            Get
                Return ResourceManager.GetString("RequiredGroupPropertyIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredGroupPropertyIsEmptyMessage() As String
            Get
                Return ResourceManager.GetString("RequiredGroupPropertyIsEmptyMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasNoIncludedObjects() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasNoIncludedObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasNoIncludedObjectsMessage() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasNoIncludedObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasNoObjects() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasNoObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasNoObjectsMessage() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasNoObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasObjects() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectClassHasObjectsMessage() As String
            Get
                Return ResourceManager.GetString("RequiredObjectClassHasObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectGroupHasNoObjects() As String
            Get
                Return ResourceManager.GetString("RequiredObjectGroupHasNoObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectGroupHasNoObjectsMessage() As String
            Get
                Return ResourceManager.GetString("RequiredObjectGroupHasNoObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectGroupHasObjects() As String
            Get
                Return ResourceManager.GetString("RequiredObjectGroupHasObjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredObjectGroupHasObjectsMessage() As String
            Get
                Return ResourceManager.GetString("RequiredObjectGroupHasObjectsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyDoesNotHaveAnyEmptyValues() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyDoesNotHaveAnyEmptyValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyDoesNotHaveAnyEmptyValuesMessage() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyDoesNotHaveAnyEmptyValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyHasEmptyValues() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyHasEmptyValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyHasEmptyValuesMessage() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyHasEmptyValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyHasValues() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyHasValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyHasValuesMessage() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyHasValuesMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyIsExcluded() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyIsExcluded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequiredPropertyIsExcludedMessage() As String
            Get
                Return ResourceManager.GetString("RequiredPropertyIsExcludedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RIBBON_MODEL_FILTER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RIBBON_MODEL_FILTER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RIBBON_MODEL_FILTER_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RIBBON_MODEL_FILTER_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ThereAreNoValidationRulesForThisValue() As String
            Get
                Return ResourceManager.GetString("ThereAreNoValidationRulesForThisValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeProperties() As String
            Get
                Return ResourceManager.GetString("TypeProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UNKNOWN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UNKNOWN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UNKNOWN_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UNKNOWN_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ValidatedPropertiesPassed() As String
            Get
                Return ResourceManager.GetString("ValidatedPropertiesPassed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValidValue() As String
            Get
                Return ResourceManager.GetString("ValidValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValidValueMessage() As String
            Get
                Return ResourceManager.GetString("ValidValueMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueDistributionAllDifferentValues() As String
            Get
                Return ResourceManager.GetString("ValueDistributionAllDifferentValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueDistributionDifferentValues() As String
            Get
                Return ResourceManager.GetString("ValueDistributionDifferentValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueDistributionEmptyOrUnavailable() As String
            Get
                Return ResourceManager.GetString("ValueDistributionEmptyOrUnavailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueDistributionSingleValue() As String
            Get
                Return ResourceManager.GetString("ValueDistributionSingleValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WARNING() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WARNING", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WARNING_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WARNING_SMALL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property X0AndX1Others() As String
            Get
                Return ResourceManager.GetString("X0AndX1Others", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property Archive_ArchiveSignatureFile() As String
            Get
                Return ResourceManager.GetString("Archive_ArchiveSignatureFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_ArchiveVersionNotSupported() As String
            Get
                Return ResourceManager.GetString("Archive_ArchiveVersionNotSupported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_EntryHasNoMd5Hash() As String
            Get
                Return ResourceManager.GetString("Archive_EntryHasNoMd5Hash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_EntryIsInvalid() As String
            Get
                Return ResourceManager.GetString("Archive_EntryIsInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_EntrySettingsNotFound() As String
            Get
                Return ResourceManager.GetString("Archive_EntrySettingsNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileCouldNotBeDecrypted() As String
            Get
                Return ResourceManager.GetString("Archive_FileCouldNotBeDecrypted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileCouldNotBeDecrypted_PasswordProtected() As String
            Get
                Return ResourceManager.GetString("Archive_FileCouldNotBeDecrypted_PasswordProtected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileCouldNotBeDecrypted_PasswordRequired() As String
            Get
                Return ResourceManager.GetString("Archive_FileCouldNotBeDecrypted_PasswordRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileDoesNotExit() As String
            Get
                Return ResourceManager.GetString("Archive_FileDoesNotExit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileIsEmpty() As String
            Get
                Return ResourceManager.GetString("Archive_FileIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileIsNotAValidArchive() As String
            Get
                Return ResourceManager.GetString("Archive_FileIsNotAValidArchive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_FileSignedByInvalidSigner() As String
            Get
                Return ResourceManager.GetString("Archive_FileSignedByInvalidSigner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_ResetExistingFile_DeleteFailed() As String
            Get
                Return ResourceManager.GetString("Archive_ResetExistingFile_DeleteFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_Application() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_Application", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_ApplicationVersion() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_ApplicationVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_ArchiveTimestamp() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_ArchiveTimestamp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_ArchiveVersion() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_ArchiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_BackwardCompatibleArchiveVersion() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_BackwardCompatibleArchiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_PasswordEncrypted() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_PasswordEncrypted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_Signature() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_Signature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SettingKey_Signer() As String
            Get
                Return ResourceManager.GetString("Archive_SettingKey_Signer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_Setting_RequiredSignature() As String
            Get
                Return ResourceManager.GetString("Archive_Setting_RequiredSignature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_Settings_MD5() As String
            Get
                Return ResourceManager.GetString("Archive_Settings_MD5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_Settings_Password() As String
            Get
                Return ResourceManager.GetString("Archive_Settings_Password", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_Settings_RequiredSignature() As String
            Get
                Return ResourceManager.GetString("Archive_Settings_RequiredSignature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Archive_SignatureSettingsIdentifier() As String
            Get
                Return ResourceManager.GetString("Archive_SignatureSettingsIdentifier", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnCellValueTypeMismatchException() As String
            Get
                Return ResourceManager.GetString("ColumnCellValueTypeMismatchException", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIsNotPartOfTheIdentityReasonMessage() As String
            Get
                Return ResourceManager.GetString("ColumnIsNotPartOfTheIdentityReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIsTypeOfThatCanBeValidatedReasonMessage() As String
            Get
                Return ResourceManager.GetString("ColumnIsTypeOfThatCanBeValidatedReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmptyValuesAreAllowedReasonMessage() As String
            Get
                Return ResourceManager.GetString("EmptyValuesAreAllowedReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmptyValuesAreNotAllowedReasonMessage() As String
            Get
                Return ResourceManager.GetString("EmptyValuesAreNotAllowedReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidOperationException() As String
            Get
                Return ResourceManager.GetString("InvalidOperationException", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoValidDefinedForThePropertyMessage() As String
            Get
                Return ResourceManager.GetString("NoValidDefinedForThePropertyMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyAllowsEmptyValues() As String
            Get
                Return ResourceManager.GetString("PropertyAllowsEmptyValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropertyValueIsValidReasonMessage() As String
            Get
                Return ResourceManager.GetString("PropertyValueIsValidReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Timestamp_Format() As String
            Get
                Return ResourceManager.GetString("Timestamp_Format", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueIsInvalidMessage() As String
            Get
                Return ResourceManager.GetString("ValueIsInvalidMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueIsNotAllowedForThePropertyReasonMessage() As String
            Get
                Return ResourceManager.GetString("ValueIsNotAllowedForThePropertyReasonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueIsValidMessage() As String
            Get
                Return ResourceManager.GetString("ValueIsValidMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueIsnonvalidatedMessage() As String
            Get
                Return ResourceManager.GetString("ValueIsnonvalidatedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueOfDataTypeCanNotBeValidatedByAValueRuleOfColumnTypeX0() As String
            Get
                Return ResourceManager.GetString("ValueOfDataTypeCanNotBeValidatedByAValueRuleOfColumnTypeX0", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
