' The application settings that Helpers/PropertySetHelper.vb reads and My/Settings.Designer.vb
' lacks (no Settings.settings in the first commit): metadata keys and values, each a plain text
' made from its name.

Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' ApplicationScopedSetting makes this read-only at run time: the value comes from the
        ''' application's config file. When the config file has no entry, DefaultSettingValue
        ''' supplies "PropertySet".
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PropertySet")>  _
        Public ReadOnly Property MetadataKeyPropertySet() As String
            Get
                ' The indexer looks the setting up by this exact text, so it must stay equal to
                ' the property name. Renaming one without the other makes the lookup fail at run
                ' time.
                Return CType(Me("MetadataKeyPropertySet"), String)
            End Get
        End Property

        ''' <summary>
        ''' Like the other keys here, it falls back to a default equal to its own name.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("UnknownPropertySet")>  _
        Public ReadOnly Property MetadataKeyUnknownPropertySet() As String
            Get
                Return CType(Me("MetadataKeyUnknownPropertySet"), String)
            End Get
        End Property

        ''' <summary>
        ''' This key is read through the same name-keyed indexer, so its text and the property name
        ''' must change together.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SpecialPropertyKind")>  _
        Public ReadOnly Property MetadataKeySpecialPropertyKind() As String
            Get
                Return CType(Me("MetadataKeySpecialPropertyKind"), String)
            End Get
        End Property

        ''' <summary>
        ''' The Value settings are values stored under the metadata keys, not keys themselves; the
        ''' default is the property name minus "MetadataValue".
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TypeProperties")>  _
        Public ReadOnly Property MetadataValueTypeProperties() As String
            Get
                Return CType(Me("MetadataValueTypeProperties"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("MaterialProperties")>  _
        Public ReadOnly Property MetadataValueMaterialProperties() As String
            Get
                Return CType(Me("MetadataValueMaterialProperties"), String)
            End Get
        End Property

        ''' <summary>
        ''' The default "OwnClassProperties" is used only when the config file gives no value.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("OwnClassProperties")>  _
        Public ReadOnly Property MetadataValueOwnClassProperties() As String
            Get
                Return CType(Me("MetadataValueOwnClassProperties"), String)
            End Get
        End Property

        ''' <summary>
        ''' Unlike its neighbours, this default is not made from the property name: it drops the
        ''' "MetadataCode" prefix and the "Classification" suffix.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("AdditionalProperties")>  _
        Public ReadOnly Property MetadataCodeAdditionalPropertiesClassification() As String
            Get
                ' The key here is the full property name, not the shorter default text.
                Return CType(Me("MetadataCodeAdditionalPropertiesClassification"), String)
            End Get
        End Property

    End Class

End Namespace
