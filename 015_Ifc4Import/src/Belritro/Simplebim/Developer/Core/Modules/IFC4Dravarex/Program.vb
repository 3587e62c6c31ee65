' Lists the IFC file formats the code can tell apart.
Namespace Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex


    Public Enum IfcFileType

        ''' <summary>
        ''' Zero is the enum's default, so unset values read as Unsupported.
        ''' </summary>
        Unsupported = 0

        Ifc = 1

        IfcZip = 2

        IfcXml = 3

        IfcStream = 4

    End Enum

End Namespace
