' Missing from the first commit: the layer names IFCBasicObjectColorsLayer reads from ConstantsLocal,
' each plain wording made from its name.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Friend NotInheritable Class ConstantsLocal

        Private Sub New()
        End Sub

        Public Const LAYER_DOCUMENTS As String = "Documents"
        Public Const LAYER_ELEMENTS As String = "Elements"
        Public Const LAYER_OBJECTS As String = "Objects"
        Public Const LAYER_OBJECT_TYPES As String = "Object types"

    End Class

End Namespace
