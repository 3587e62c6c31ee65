' Stand-ins for the hidden-string helpers that part 013 calls: StringTable.GetString
' (CubeLayerUpgradeIfc2x3ModelToIfc4.TableTypeMap.vb), ProtectedStrings.Get (IFC2x3 wrappers), section4Dict
' (Ifc4.ResourceToRightCircularCylinder.vb) and HiddenStrings.Ifc4Texts.GetString (IFC4 wrappers that import HiddenStrings.Ifc4Texts).
' The hidden texts are not decoded: each number gives a stable stand-in text made from it.
Namespace Simplebim.Developer.Core.Libraries.IFC4

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Friend NotInheritable Class ProtectedStrings

        Private Sub New()
        End Sub

        Friend Shared Function [Get](ByVal id As Integer) As String
            Return StringTable.GetString(id)
        End Function

    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Friend Module Section4Strings

        Friend Function section4Dict(ByVal id As Integer) As String
            Return StringTable.GetString(id)
        End Function

    End Module

End Namespace

Namespace Global.HiddenStrings

    Friend Module Ifc4Texts

        Friend Function GetString(ByVal id As Integer) As String
            Return Belritro.Simplebim.Developer.Core.Libraries.IFC4.StringTable.GetString(id)
        End Function

    End Module

End Namespace
