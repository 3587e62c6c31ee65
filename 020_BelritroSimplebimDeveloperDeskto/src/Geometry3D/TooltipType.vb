' Tooltip kinds numbered 0 to 2, with QuickSelect as the default value.
Namespace Geometry3D
Public Enum TooltipType
    QuickSelect
    CommonProperties
    CommonPropertiesPlusSum
End Enum
End Namespace
