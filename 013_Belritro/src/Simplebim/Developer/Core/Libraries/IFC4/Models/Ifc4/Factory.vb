Imports Belritro.Simplebim.Developer.Core.Application.EntitiesBasic

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Partial Public Class Factory


#Region "Functions"
        ''' <summary>
        ''' Private so code outside this class cannot create a Factory instance.
        ''' </summary>
        Private Sub New()

        End Sub


#End Region


    End Class
End Namespace
