Namespace Belritro.Lorrevan.Developer.Core.Modules.IFC4Dravarex
''' <summary>
''' Predefined types for file types supported by IFC4Cubifier.
''' </summary>
Public Enum IfcFileType
    ''' <summary>
    ''' Zero, so an unset IfcFileType defaults to Unsupported.
    ''' </summary>
    Unsupported = 0
    Ifc
    IfcZip 
    IfcXml 
    IfcStream
End Enum
End Namespace
