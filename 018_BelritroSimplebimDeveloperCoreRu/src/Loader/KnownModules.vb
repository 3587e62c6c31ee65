' Missing from the first commit: the full names of part 010's module interfaces that ModuleInfo and
' ModuleLoader test with Type.GetInterface, which compares names case-sensitively.
Namespace Loader

    ''' <summary>
    ''' Full names of the layer and template module interfaces.
    ''' </summary>
    Friend NotInheritable Class KnownModules

        Public Const ILayerModule As String = "Belritro.Simplebim.Developer.Core.DataCube.Layers.ILayerModule"

        Public Const ITemplateModule As String = "Belritro.Simplebim.Developer.Core.DataCube.Layers.ITemplateModule"

    End Class
End Namespace
