Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube


Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Classifications


        ''' <summary>
        ''' Get the Mandatory classification for this Cube. Mandatory classifications has its own namespace
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetExpressMandatoryClassification(cube As Cube) As NamedClassification
            ' Passes the cube straight to DC.Classifications without checks of its own, so a null
            ' cube is not caught here.
            Return DC.Classifications.GetIfc4MandatoryClassification(cube)
        End Function

    End Class

End Namespace
