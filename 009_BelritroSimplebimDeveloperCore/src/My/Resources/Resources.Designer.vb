Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Core.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ApplicationSettingsKey() As String
            Get
                Return ResourceManager.GetString("ApplicationSettingsKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CharFileSeparator() As String
            Get
                Return ResourceManager.GetString("CharFileSeparator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CompoundUnit_LinearVelocityUnit() As String
            Get
                Return ResourceManager.GetString("CompoundUnit_LinearVelocityUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsFilePath() As String
            Get
                Return ResourceManager.GetString("SettingsFilePath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StandaloneSettingsKey() As String
            Get
                Return ResourceManager.GetString("StandaloneSettingsKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StandaloneSettingsPath() As String
            Get
                Return ResourceManager.GetString("StandaloneSettingsPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TopLevelSettingsKey() As String
            Get
                Return ResourceManager.GetString("TopLevelSettingsKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToRead() As String
            Get
                Return ResourceManager.GetString("UnableToRead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToWrite() As String
            Get
                Return ResourceManager.GetString("UnableToWrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnitDefinitionBase_UnitTypeAndSymbolSeparator() As String
            Get
                Return ResourceManager.GetString("UnitDefinitionBase_UnitTypeAndSymbolSeparator", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
