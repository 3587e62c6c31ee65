''' <summary>
''' Represents an IModule that includes a config
''' </summary>
''' <remarks></remarks>
Public Interface IWithModuleConfiguration

    ''' <summary>
    ''' Read-only, so callers can see but not replace the configuration.
    ''' </summary>
    ReadOnly Property Configuration As ModuleConfiguration

End Interface
