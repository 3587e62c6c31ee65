Namespace Lorrevan.Developer.Core.Libraries.IFC4

''' <summary>
''' Implicit values, so reordering renumbers members.
''' </summary>
Public Enum IfcVersion
    ''' <summary>
    ''' Value 0, so unset fields default here.
    ''' </summary>
    Unknown
    Ifc151
    Ifc2
    ifc2x
    Ifc2x2
    Ifc2x3
    Ifc4
End Enum
End Namespace
