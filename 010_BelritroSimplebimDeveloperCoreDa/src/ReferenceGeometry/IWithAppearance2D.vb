' Covers a 2D appearance with an optional parent and a removable override set by key, and its info
' is either returned or resolved into the caller's ByRef value.
Namespace ReferenceGeometry
Public Interface IWithAppearance2D
    ReadOnly Property HasAppearance2DParent As Boolean
    ReadOnly Property Appearance2DParent As IWithAppearance2D
    Sub SetAppearance2DOverride(key As String)
    Sub RemoveAppearance2DOverride()
    Function GetAppearance2DInfo() As Appearance2DInfo
    Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo)
End Interface
End Namespace
