' The string resources the part's files read through My.Resources (Resources.resx holds their plain
' wording); the grouped names (My.Resources.Strings.X, ...) read the same resource table.
Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Module Resources

        ''' <summary>
        ''' Each property here reads its text from the shared ResourceManager on every call and
        ''' caches nothing, so a change to resourceCulture or to the resource table shows up on the
        ''' next read.
        ''' </summary>
        Friend ReadOnly Property Application_Warning_ArrayLengthShouldBeTriple() As String
            Get
                ' The key is a literal that repeats the property name. Renaming the property does
                ' not rename the key, so the two must be kept equal by hand, or the lookup finds
                ' no entry.
                Return ResourceManager.GetString("Application_Warning_ArrayLengthShouldBeTriple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Argument_Empty() As String
            Get
                ' When resourceCulture is Nothing, ResourceManager uses the calling thread's
                ' current UI culture. If that culture has no entry for the key, it falls back
                ' through parent cultures to the neutral resources.
                Return ResourceManager.GetString("Argument_Empty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChainedDictionaryDuplicateKeyError() As String
            Get
                ' GetString returns Nothing when no resource set holds this key, rather than
                ' throwing, so a caller may get a null message text.
                Return ResourceManager.GetString("ChainedDictionaryDuplicateKeyError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TraceMessage_CouldNotAddRowToModel() As String
            Get
                ' GetString throws InvalidOperationException if the entry under this key is not a
                ' string resource, so the resx entry must stay a plain string.
                Return ResourceManager.GetString("TraceMessage_CouldNotAddRowToModel", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' The property is ReadOnly with no setter, so the returned text can only change through
        ''' the resource table or the culture.
        ''' </summary>
        Friend ReadOnly Property ListColumnToStringSuffix() As String
            Get
                Return ResourceManager.GetString("ListColumnToStringSuffix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeDate() As String
            Get
                ' Lookups use the default case-sensitive matching, so the key must match the resx
                ' entry's casing exactly, including mixed-case names such as this one.
                Return ResourceManager.GetString("DataTypeDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeDateTime() As String
            Get
                ' The properties are Friend, so only code in the same assembly can read these
                ' texts.
                Return ResourceManager.GetString("DataTypeDateTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeNameBoolean() As String
            Get
                Return ResourceManager.GetString("DataTypeNameBoolean", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeReference() As String
            Get
                Return ResourceManager.GetString("DataTypeReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeString() As String
            Get
                Return ResourceManager.GetString("DataTypeString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataTypeTimeOfDay() As String
            Get
                ' Each getter makes its own lookup, so two reads under different cultures can
                ' return different texts for the same property.
                Return ResourceManager.GetString("DataTypeTimeOfDay", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Debug_WriteOnce_ObjectWrittenMoreThanOnce() As String
            Get
                Return ResourceManager.GetString("Debug_WriteOnce_ObjectWrittenMoreThanOnce", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DebuggerCountItems_Text() As String
            Get
                Return ResourceManager.GetString("DebuggerCountItems_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirectAccessCollection_NotIncrement() As String
            Get
                Return ResourceManager.GetString("DirectAccessCollection_NotIncrement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property E00002_GroupIsDisposed() As String
            Get
                ' The underscores and uppercase letters in the property name are kept unchanged in
                ' the key, because lookup matches the literal character for character.
                Return ResourceManager.GetString("E00002_GroupIsDisposed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_INVALID_MATRIX() As String
            Get
                ' An all-uppercase key such as this one matches only an all-uppercase resx entry
                ' under the default case-sensitive lookup.
                Return ResourceManager.GetString("ERR_INVALID_MATRIX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInvalidClassificationMetadataTagKey() As String
            Get
                Return ResourceManager.GetString("ErrorInvalidClassificationMetadataTagKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorRecreatingDoubleStructure() As String
            Get
                Return ResourceManager.GetString("ErrorRecreatingDoubleStructure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorStringNotValidColumnType() As String
            Get
                Return ResourceManager.GetString("ErrorStringNotValidColumnType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAppearance2D() As String
            Get
                Return ResourceManager.GetString("ExceptionAppearance2D", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAppearance3D() As String
            Get
                Return ResourceManager.GetString("ExceptionAppearance3D", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAppearance3DKeyCannotBeNullOrEmpty() As String
            Get
                ' As with every getter in this module, the culture comes from the resourceCulture
                ' field, not from a value passed by the caller.
                Return ResourceManager.GetString("ExceptionAppearance3DKeyCannotBeNullOrEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionColumnViewReferenceNotRelatedToTable() As String
            Get
                Return ResourceManager.GetString("ExceptionColumnViewReferenceNotRelatedToTable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFoundNoneInCube() As String
            Get
                Return ResourceManager.GetString("ExceptionFoundNoneInCube", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionModelColumnReferenceMustBeStringColumnBecauseColumnTypeIsName() As String
            Get
                ' A long key like this one must match its resx name in full; ResourceManager does
                ' no prefix or partial matching.
                Return ResourceManager.GetString("ExceptionModelColumnReferenceMustBeStringColumnBecauseColumnTypeIsName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidClassificationTagReceived() As String
            Get
                Return ResourceManager.GetString("InvalidClassificationTagReceived", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidParentWasGiven() As String
            Get
                Return ResourceManager.GetString("InvalidParentWasGiven", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KEY_SHOULD_NOT_BE_NULL() As String
            Get
                Return ResourceManager.GetString("KEY_SHOULD_NOT_BE_NULL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeasureName() As String
            Get
                Return ResourceManager.GetString("MeasureName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Classification_Tostring() As String
            Get
                Return ResourceManager.GetString("Classification_Tostring", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoItemWithKey() As String
            Get
                ' If the key is absent from both the chosen culture and the neutral resources, the
                ' result is Nothing.
                Return ResourceManager.GetString("NoItemWithKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParamType() As String
            Get
                Return ResourceManager.GetString("ParamType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Property_has_an_unusual_value() As String
            Get
                Return ResourceManager.GetString("Property_has_an_unusual_value", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource_OwlModel_DataModelNameSpace() As String
            Get
                ' These keys share the Resource_OwlModel_ prefix only in their names; each one is
                ' still looked up on its own, with nothing read as a group.
                Return ResourceManager.GetString("Resource_OwlModel_DataModelNameSpace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource_OwlModel_FullVolumePropertyName() As String
            Get
                Return ResourceManager.GetString("Resource_OwlModel_FullVolumePropertyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource_OwlModel_GeometryClassName() As String
            Get
                Return ResourceManager.GetString("Resource_OwlModel_GeometryClassName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource_OwlModel_GeometryPropertyName() As String
            Get
                Return ResourceManager.GetString("Resource_OwlModel_GeometryPropertyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource_OwlModel_GeometryTypePropertyName() As String
            Get
                Return ResourceManager.GetString("Resource_OwlModel_GeometryTypePropertyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RowView_cellStatus_0() As String
            Get
                Return ResourceManager.GetString("RowView_cellStatus_0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StreamOutOfRange() As String
            Get
                Return ResourceManager.GetString("StreamOutOfRange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StreamParseException() As String
            Get
                Return ResourceManager.GetString("StreamParseException", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property emptyMeasureValue() As String
            Get
                ' This key starts with a lowercase letter, so a resx entry that starts with an
                ' uppercase letter would not be found.
                Return ResourceManager.GetString("emptyMeasureValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error3_debugTableString() As String
            Get
                ' The digit and underscore in the key are part of the literal and must appear the
                ' same way in the resx name.
                Return ResourceManager.GetString("error3_debugTableString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error5_missingColumnTable() As String
            Get
                Return ResourceManager.GetString("error5_missingColumnTable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str_RowsNotDefinedOnTheSameTableAsClassificationCollection_3args() As String
            Get
                ' This is the last module getter; the grouped classes after the module repeat the
                ' same lookup pattern through qualified names.
                Return ResourceManager.GetString("str_RowsNotDefinedOnTheSameTableAsClassificationCollection_3args", resourceCulture)
            End Get
        End Property
    End Module

    ''' <summary>
    ''' Each grouped class is NotInheritable and holds only Shared read-only properties. They reach
    ''' the module's ResourceManager and culture by qualifying with Resources, because the classes
    ''' sit beside the module rather than inside it.
    ''' </summary>
    Friend NotInheritable Class Chars

        Friend Shared ReadOnly Property EP_UDI_ElectricCurrentUnit() As String
            Get
                ' This lookup reads the culture through Resources.Culture on each call, while the
                ' module's own getters use the resourceCulture field directly.
                Return Resources.ResourceManager.GetString("EP_UDI_ElectricCurrentUnit", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property EP_UDI_ForceUnit() As String
            Get
                ' A new culture takes effect here on the next read, since nothing caches the
                ' returned text.
                Return Resources.ResourceManager.GetString("EP_UDI_ForceUnit", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property EP_UDI_LinearVelocityUnit() As String
            Get
                Return Resources.ResourceManager.GetString("EP_UDI_LinearVelocityUnit", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property EP_UDI_SoundPressureUnit() As String
            Get
                Return Resources.ResourceManager.GetString("EP_UDI_SoundPressureUnit", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property EP_UDI_ThermalTransmittanceUnit() As String
            Get
                Return Resources.ResourceManager.GetString("EP_UDI_ThermalTransmittanceUnit", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property EP_UDI_VolumetricFlowrateUnit() As String
            Get
                Return Resources.ResourceManager.GetString("EP_UDI_VolumetricFlowrateUnit", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Nothing here fixes an English culture. The lookup uses Resources.Culture like every other
    ''' group, so the returned text follows whatever culture is set.
    ''' </summary>
    Friend NotInheritable Class ExceptionsEnglish

        Friend Shared ReadOnly Property Add_TypeOfTableDoesNotCorrespondToDefaultTableType() As String
            Get
                ' The key is the bare property name, with no class prefix, so keys in all groups
                ' and in the module share one namespace in the resource table and must be
                ' distinct.
                Return Resources.ResourceManager.GetString("Add_TypeOfTableDoesNotCorrespondToDefaultTableType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvertToFullAccess_CannotBeFromDifferentModel() As String
            Get
                Return Resources.ResourceManager.GetString("ConvertToFullAccess_CannotBeFromDifferentModel", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvertToFullAccess_CannotBeNothing() As String
            Get
                Return Resources.ResourceManager.GetString("ConvertToFullAccess_CannotBeNothing", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Convert_ModelTableCollection_UnsupportedTableType() As String
            Get
                Return Resources.ResourceManager.GetString("Convert_ModelTableCollection_UnsupportedTableType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ModelTableCollection_Add_UnsupportedTableType() As String
            Get
                Return Resources.ResourceManager.GetString("ModelTableCollection_Add_UnsupportedTableType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Param_item() As String
            Get
                Return Resources.ResourceManager.GetString("Param_item", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Param_newType() As String
            Get
                Return Resources.ResourceManager.GetString("Param_newType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlreadyExists() As String
            Get
                Return Resources.ResourceManager.GetString("TableAlreadyExists", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This group holds a single property and uses the same shared lookup.
    ''' </summary>
    Friend NotInheritable Class Ids

        Friend Shared ReadOnly Property UnknownKeywordReference() As String
            Get
                ' A missing entry yields Nothing here as well; no default text is supplied.
                Return Resources.ResourceManager.GetString("UnknownKeywordReference", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This group also holds a single property, read through the shared ResourceManager.
    ''' </summary>
    Friend NotInheritable Class LocalizedString

        Friend Shared ReadOnly Property Actor2DCollection_InvalidOperationException() As String
            Get
                Return Resources.ResourceManager.GetString("Actor2DCollection_InvalidOperationException", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The three properties in this group each make an independent lookup on every read.
    ''' </summary>
    Friend NotInheritable Class Messages

        Friend Shared ReadOnly Property ModelRowQuery_InvalidModelDetectedFormat() As String
            Get
                Return Resources.ResourceManager.GetString("ModelRowQuery_InvalidModelDetectedFormat", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ModelRowQuery_UnknownStringOperator() As String
            Get
                ' GetString returns the text as stored. Any placeholders it holds are filled by
                ' the caller, not by this getter.
                Return Resources.ResourceManager.GetString("ModelRowQuery_UnknownStringOperator", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Query_StringOperatorArgument() As String
            Get
                Return Resources.ResourceManager.GetString("Query_StringOperatorArgument", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The properties in this group use uppercase keys, which must match the resx names exactly
    ''' under case-sensitive lookup.
    ''' </summary>
    Friend NotInheritable Class Strings

        Friend Shared ReadOnly Property ERR_STR_ERROR_DURING_EXPORT() As String
            Get
                Return Resources.ResourceManager.GetString("ERR_STR_ERROR_DURING_EXPORT", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERR_STR_NULL_VALUE() As String
            Get
                Return Resources.ResourceManager.GetString("ERR_STR_NULL_VALUE", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERR_STR_READONLY() As String
            Get
                Return Resources.ResourceManager.GetString("ERR_STR_READONLY", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERR_VAL_NULL_VALUE() As String
            Get
                Return Resources.ResourceManager.GetString("ERR_VAL_NULL_VALUE", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property LBL_STR_LIST_OF_COUNTITEMS() As String
            Get
                Return Resources.ResourceManager.GetString("LBL_STR_LIST_OF_COUNTITEMS", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TBL_HDR_COL_VAL() As String
            Get
                ' The last property of this group follows the same rule: the literal key and the
                ' property name are kept equal by hand.
                Return Resources.ResourceManager.GetString("TBL_HDR_COL_VAL", Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The class name starts with a lowercase letter, and callers must write it that way. Its eight
    ''' properties use the same qualified lookup as the other groups.
    ''' </summary>
    Friend NotInheritable Class information

        Friend Shared ReadOnly Property StringBooleanCollectionCannotBeAddedToColumn() As String
            Get
                Return Resources.ResourceManager.GetString("StringBooleanCollectionCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringBooleanValueCannotBeAddedToColumn() As String
            Get
                Return Resources.ResourceManager.GetString("StringBooleanValueCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringColumnCannotBeSetToNothing() As String
            Get
                ' A resource entry that is not a string makes GetString throw
                ' InvalidOperationException, here as in every other getter.
                Return Resources.ResourceManager.GetString("StringColumnCannotBeSetToNothing", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringDoubleCollectionCannotBeAddedToColumn() As String
            Get
                Return Resources.ResourceManager.GetString("StringDoubleCollectionCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringDoubleValueCannotBeAddedToColumn() As String
            Get
                Return Resources.ResourceManager.GetString("StringDoubleValueCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringIncorrectColumnType() As String
            Get
                Return Resources.ResourceManager.GetString("StringIncorrectColumnType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringIntegerCollectionCannotBeAddedToColumn() As String
            Get
                Return Resources.ResourceManager.GetString("StringIntegerCollectionCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringIntegerValueCannotBeAddedToColumn() As String
            Get
                ' Each read performs a fresh lookup, so this text can differ between threads whose
                ' UI cultures differ when Resources.Culture is Nothing.
                Return Resources.ResourceManager.GetString("StringIntegerValueCannotBeAddedToColumn", Resources.Culture)
            End Get
        End Property
    End Class

    ' Encrypted resource strings: not decoded; each gives a stand-in text made from its number.
    Friend NotInheritable Class CryptedStrings

        ''' <summary>
        ''' Unlike every other property in the file, these make no resource lookup and do not depend
        ''' on culture. String.Format always returns a string, so they never return Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property R20348() As String
            Get
                ' X8 formats the integer as eight uppercase hexadecimal digits, zero-padded. 20348
                ' is 0x4F7C, so the result is 00004F7C-0000-0000-0000-000000000000.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 20348)
            End Get
        End Property

        ''' <summary>
        ''' Only the first group of the pattern varies. 20700 is 0x50DC, giving 000050DC followed by
        ''' the fixed zero groups.
        ''' </summary>
        Friend Shared ReadOnly Property R20700() As String
            Get
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 20700)
            End Get
        End Property

        Friend Shared ReadOnly Property R21064() As String
            Get
                ' 21064 is 0x5248, so the first group reads 00005248.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 21064)
            End Get
        End Property

        Friend Shared ReadOnly Property R22006() As String
            Get
                ' 22006 is 0x55F6. Any value below 65536 fits in four hex digits, so the first
                ' four of the eight are zeros.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 22006)
            End Get
        End Property

        Friend Shared ReadOnly Property R22188() As String
            Get
                ' 22188 is 0x56AC, so the first group reads 000056AC.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 22188)
            End Get
        End Property

        Friend Shared ReadOnly Property R22400() As String
            Get
                ' 22400 is 0x5780, so the first group reads 00005780.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 22400)
            End Get
        End Property

        Friend Shared ReadOnly Property R22594() As String
            Get
                ' 22594 is 0x5842, so the first group reads 00005842.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 22594)
            End Get
        End Property

        Friend Shared ReadOnly Property R22830() As String
            Get
                ' 22830 is 0x592E, so the first group reads 0000592E.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 22830)
            End Get
        End Property

        Friend Shared ReadOnly Property R23012() As String
            Get
                ' 23012 is 0x59E4, so the first group reads 000059E4. The result is rebuilt on
                ' every read, since nothing is stored.
                Return String.Format("{0:X8}-0000-0000-0000-000000000000", 23012)
            End Get
        End Property
    End Class

End Namespace
