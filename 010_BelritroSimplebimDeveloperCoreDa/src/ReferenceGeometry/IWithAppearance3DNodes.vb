' Covers per-node 3D appearance: an optional node override, plus appearance info looked up by
' Geometry3DNodeKey that is either returned or resolved into the caller's ByRef value.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
Public Interface IWithAppearance3DNodes
    ReadOnly Property HasAppearance3DNodeOverride As Boolean
    ReadOnly Property Appearance3DNodeOverride As Appearance3DNodeOverride
    Function GetAppearance3DNodeInfo(nodeKey As Geometry3DNodeKey) As Appearance3DInfo
    Sub ResolveAppearance3DNodeInfo(nodeKey As Geometry3DNodeKey, ByRef info As Appearance3DInfo)
End Interface
End Namespace
