Option Strict On
Option Explicit On


Namespace Loader
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module ModuleLoaderResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Belritro.Simplebim.Developer.Core.Runtime.Loader.SimplebimLoader.Resources", GetType(ModuleLoaderResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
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

        Friend ReadOnly Property ModuleDirectoryPathFormat() As String
            Get
                Return ResourceManager.GetString("ModuleDirectoryPathFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadAssembliesAndModulesFormat() As String
            Get
                Return ResourceManager.GetString("LoadAssembliesAndModulesFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SkipAssemblyBlockListFormat() As String
            Get
                Return ResourceManager.GetString("SkipAssemblyBlockListFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadModulesFromAssemblyFormat() As String
            Get
                Return ResourceManager.GetString("LoadModulesFromAssemblyFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SkipModuleBlockListFormat() As String
            Get
                Return ResourceManager.GetString("SkipModuleBlockListFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadCubifierFormat() As String
            Get
                Return ResourceManager.GetString("LoadCubifierFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadDecubifierFormat() As String
            Get
                Return ResourceManager.GetString("LoadDecubifierFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadLayerFormat() As String
            Get
                Return ResourceManager.GetString("LoadLayerFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadTemplateFormat() As String
            Get
                Return ResourceManager.GetString("LoadTemplateFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadModelViewFormat() As String
            Get
                Return ResourceManager.GetString("LoadModelViewFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToLoadModuleFormat() As String
            Get
                Return ResourceManager.GetString("FailedToLoadModuleFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToLoadTypeFormat() As String
            Get
                Return ResourceManager.GetString("FailedToLoadTypeFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AssemblyLoadFailurePrefix() As String
            Get
                Return ResourceManager.GetString("AssemblyLoadFailurePrefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnrecognizedAssemblyFormat() As String
            Get
                Return ResourceManager.GetString("UnrecognizedAssemblyFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AssemblyLoadUnexpectedErrorFormat() As String
            Get
                Return ResourceManager.GetString("AssemblyLoadUnexpectedErrorFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadTimeFormat() As String
            Get
                Return ResourceManager.GetString("LoadTimeFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ModuleLoaderError() As String
            Get
                Return ResourceManager.GetString("ModuleLoaderError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadAssembliesAndModulesTotalTimeFormat() As String
            Get
                Return ResourceManager.GetString("LoadAssembliesAndModulesTotalTimeFormat", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
