Imports Belritro.Simplebim.Developer.Core.Settings
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.Drawing

Namespace Loader

    ''' <summary>
    ''' Represents a module plugin.
    ''' </summary>
    <DebuggerDisplay("Name = {Name}")>
    Public Class ModuleInfo

        Private _type As Type
        Private _name As String, _description As String
        Private _image As Bitmap
        Private _guid As Guid
        Private _enabled As Boolean
        Private _asmname As String, _ver As Version
        Private _config As ModuleConfiguration
        Private _settings As StandaloneSettings

        ''' <summary>
        ''' Takes the module's type and data from a module instance, and the file name and version
        ''' of the assembly that holds it.
        ''' </summary>
        Public Sub New(moduleInstance As IModule, assemblyFileName As String, assemblyVersion As Version)
            _type = moduleInstance.GetType()
            _name = moduleInstance.Name
            _description = moduleInstance.Description
            _image = moduleInstance.Image
            _guid = moduleInstance.Guid
            _enabled = moduleInstance.Enabled
            _asmname = assemblyFileName
            _ver = assemblyVersion
            _config = If(TryCast(moduleInstance, IWithModuleConfiguration)?.Configuration, New ModuleConfiguration())
            _settings = TryCast(moduleInstance, IWithModuleSettings)?.Settings
        End Sub

        ''' <summary>
        ''' Indicates a module system type <see cref="Type"/>.
        ''' </summary>
        Public ReadOnly Property Type As Type
            Get
                Return _type
            End Get
        End Property

        ''' <summary>
        ''' Indicates an assembly information: filename of the module plugin binary .dll file.
        ''' </summary>
        Public ReadOnly Property Assembly As String
            Get
                Return _asmname
            End Get
        End Property

        ''' <summary>
        ''' Indicates an assembly version information - version of module plugin binary .dll file.
        ''' </summary>
        Public ReadOnly Property Version As Version
            Get
                Return _ver
            End Get
        End Property

        ''' <summary>
        ''' Indicates a modules name <see cref="IModule.Name"/>.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Indicates a modules description <see cref="IModule.Description"/>.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property

        ''' <summary>
        ''' Indicates a modules images <see cref="IModule.Image"/>.
        ''' </summary>
        Public ReadOnly Property Image As Image
            Get
                Return _image
            End Get
        End Property

        ''' <summary>
        ''' Indicates a modules globaly unique identifier <see cref="IModule.Guid"/>.
        ''' </summary>
        Public ReadOnly Property Guid As Guid
            Get
                Return _guid
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module is enabled or not <see cref="IModule.Enabled"/>.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean
            Get
                Return _enabled
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements a layer <see cref="ILayerModule"/>.
        ''' </summary>
        Public ReadOnly Property IsLayer As Boolean
            Get
                ' The interface is matched by its full name, so renaming or moving it to another
                ' namespace silently makes this False. Type must be set, or this throws
                ' NullReferenceException.
                Return Type.GetInterface(KnownModules.ILayerModule) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements a cubifier <see cref="ICubifierModule"/>.
        ''' </summary>
        Public ReadOnly Property IsCubifier As Boolean
            Get
                ' The interface name is written out in full here, so it must be kept in step with
                ' the interface's actual namespace by hand.
                Return Type.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.Exchange.ICubifierModule") IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements a decubifier <see cref="IDecubifierModule"/>.
        ''' </summary>
        Public ReadOnly Property IsDecubifier As Boolean
            Get
                Return Type.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.Exchange.IDecubifierModule") IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements a modelview <see cref="IModelViewModule"/>.
        ''' </summary>
        Public ReadOnly Property IsModelView As Boolean
            Get
                Return Type.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.IModelViewModule") IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements a template <see cref="ITemplateModule"/>.
        ''' </summary>
        Public ReadOnly Property IsTemplate As Boolean
            Get
                Return Type.GetInterface(KnownModules.ITemplateModule) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements custom configuration <see cref="IWithModuleConfiguration"/>.
        ''' </summary>
        Public ReadOnly Property HasConfiguration As Boolean
            Get
                ' An empty configuration counts the same as having none.
                Return Configuration.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Indicates the modules custom configuration <see cref="IWithModuleConfiguration.Configuration"/>.
        ''' </summary>
        Public ReadOnly Property Configuration As ModuleConfiguration
            Get
                Return _config
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the module implements custom standalone settings <see cref="IWithModuleSettings"/>.
        ''' </summary>
        Public ReadOnly Property HasSettings As Boolean
            Get
                ' A Nothing settings object and an empty one both count as having no settings.
                Return If(_settings IsNot Nothing, Not _settings.IsEmpty, False)
            End Get
        End Property

        ''' <summary>
        ''' Indicates the modules standalone settings <see cref="IWithModuleSettings.Settings"/>.
        ''' </summary>
        Public ReadOnly Property Settings As StandaloneSettings
            Get
                Return _settings
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the module type, or returns Nothing if that fails.
        ''' </summary>
        Public Function GetInstance() As Object
            Try
                ' Any failure is swallowed, including a type with no public parameterless
                ' constructor or a constructor that throws. Callers must expect Nothing rather
                ' than an exception.
                Return Activator.CreateInstance(Type)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Holds loaded modules keyed by Guid, with at most one module per Guid.
    ''' </summary>
    Public Class ModuleInfoCollection
        Inherits KeyedCollection(Of String, ModuleInfo)

        Sub New()
        End Sub

        Protected Overrides Function GetKeyForItem(item As ModuleInfo) As String
            ' The key is the Guid in its default hyphenated text form. Add looks it up with the
            ' same ToString, so the two stay consistent.
            Return item.Guid.ToString
        End Function

        ''' <summary>
        ''' This Overloads hides the base Add only for calls typed as ModuleInfoCollection. A call
        ''' through the base type skips the check, and KeyedCollection then throws ArgumentException
        ''' on a duplicate key.
        ''' </summary>
        Public Overloads Sub Add(item As ModuleInfo)
            ' A second module with a Guid already in the collection is not added; the first one is
            ' kept, and the error names both the rejected module and the one already held under
            ' that key.
            If Not Contains(item.Guid.ToString) Then
                MyBase.Add(item)
            Else
                Application.ReportError(String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.Errors.err1958, item.Guid, item.Name, Me.Item(item.Guid.ToString).Name))
            End If
        End Sub

    End Class

End Namespace
