' Missing from the first commit: the strongly typed class over My/Resources/Resources.resx, with the
' strings controlSchemaProperties reads.
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Desktop.Modules.Basic.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property GUID_SCHEMA_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("GUID_SCHEMA_PROPERTIES")
            End Get
        End Property

        Friend ReadOnly Property label_ControlSchemaProperties() As String
            Get
                Return ResourceManager.GetString("label_ControlSchemaProperties")
            End Get
        End Property

        Friend ReadOnly Property message_ControlSchemaProperties() As String
            Get
                Return ResourceManager.GetString("message_ControlSchemaProperties")
            End Get
        End Property

        Friend ReadOnly Property label_Identities() As String
            Get
                Return ResourceManager.GetString("label_Identities")
            End Get
        End Property

        Friend ReadOnly Property label_Classifications() As String
            Get
                Return ResourceManager.GetString("label_Classifications")
            End Get
        End Property

        Friend ReadOnly Property header_mapping() As String
            Get
                Return ResourceManager.GetString("header_mapping")
            End Get
        End Property

        Friend ReadOnly Property messagebox_DefaultItemIdentifier() As String
            Get
                Return ResourceManager.GetString("messagebox_DefaultItemIdentifier")
            End Get
        End Property

        Friend ReadOnly Property label_MetadataItems() As String
            Get
                Return ResourceManager.GetString("label_MetadataItems")
            End Get
        End Property

        Friend ReadOnly Property message_Metadata_ValuesEmpty() As String
            Get
                Return ResourceManager.GetString("message_Metadata_ValuesEmpty")
            End Get
        End Property

        Friend ReadOnly Property message_Metadata_Values() As String
            Get
                Return ResourceManager.GetString("message_Metadata_Values")
            End Get
        End Property

        Friend ReadOnly Property message_SemanticIdentity() As String
            Get
                Return ResourceManager.GetString("message_SemanticIdentity")
            End Get
        End Property

        Friend ReadOnly Property message_NamedIdentity() As String
            Get
                Return ResourceManager.GetString("message_NamedIdentity")
            End Get
        End Property
    End Module
End Namespace
