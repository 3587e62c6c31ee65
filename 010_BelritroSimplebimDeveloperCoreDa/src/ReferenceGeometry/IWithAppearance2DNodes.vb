' Covers per-node 2D appearance: an optional node override, plus appearance info looked up by
' Geometry2DNodeKey that is either returned or resolved into the caller's ByRef value.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
Public Interface IWithAppearance2DNodes
    ReadOnly Property HasAppearance2DNodeOverride As Boolean
    ReadOnly Property Appearance2DNodeOverride As Appearance2DNodeOverride
    Function GetAppearance2DNodeInfo(nodeKey As Geometry2DNodeKey) As Appearance2DInfo
    Sub ResolveAppearance2DNodeInfo(nodeKey As Geometry2DNodeKey, ByRef info As Appearance2DInfo)
End Interface
End Namespace
