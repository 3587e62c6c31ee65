Imports Belritro.simplebim.Developer.Core.Application.DotNET
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.DC.Expression
Imports Belritro.simplebim.Developer.Core.Libraries.DC.Schema

Namespace simplebim.Developer.Core.Libraries.IFC2x3
    Partial Public Class PropertySets
        ''' <summary>
        ''' ctor
        ''' </summary>
        Private Sub New()
        End Sub
    End Class
End Namespace
