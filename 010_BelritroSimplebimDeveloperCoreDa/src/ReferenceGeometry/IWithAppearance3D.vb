' This is the 3D form of the 2D appearance contract, with an optional parent and a removable
' key-set override. It adds Try-style color and transparency getters, each returning a Boolean
' alongside its ByRef value, and info that is either returned or resolved by reference.
Namespace ReferenceGeometry
Public Interface IWithAppearance3D
    ReadOnly Property HasAppearance3DParent As Boolean
    ReadOnly Property Appearance3DParent As IWithAppearance3D
    ''' <summary>The item's own 3D appearance override (017/026 read a parent's), when HasAppearance3DOverride.</summary>
    ReadOnly Property HasAppearance3DOverride As Boolean
    ReadOnly Property Appearance3DOverride As Appearance3D
    Sub SetAppearance3DOverride(key As String)
    Sub RemoveAppearance3DOverride()
    Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean
    Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean
    Function GetAppearance3DInfo() As Appearance3DInfo
    Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo)
End Interface
End Namespace
