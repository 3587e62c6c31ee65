Namespace Simplebim.Developer.Core.Libraries.IFC4

''' <summary>
''' Implicit values, so reordering renumbers members.
''' </summary>
Public Enum IfcVersion
    ''' <summary>
    ''' Value 0, so unset fields default here.
    ''' </summary>
    Unknown
    ' One enum for the values callers in 005, 015, 016 and 017 name, added in release order.
    None
    Ifc151
    Ifc2
    ifc2x
    Ifc2x2
    Ifc2x3
    Ifc2x3TC1
    IfcVersion4Alpha
    Ifc4
    IfcVersion4Add2
    Ifc4Dtv
    Ifc4Rv
    Ifc4IV
    DC4
    VERSION_4X1
    Latest4X2
    Ifc4x3
End Enum
End Namespace
