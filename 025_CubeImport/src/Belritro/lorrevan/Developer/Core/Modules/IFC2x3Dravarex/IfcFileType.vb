' Names file kinds with fixed integer codes.
Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

    Public Enum IfcFileType
        ''' <summary>
        ''' Zero is the default value, so an unset variable reads as Unsupported.
        ''' </summary>
        Unsupported = 0
        Ifc = 1
        IfcZip = 2
        IfcXml = 3
        IfcStream = 4
    End Enum

End Namespace
