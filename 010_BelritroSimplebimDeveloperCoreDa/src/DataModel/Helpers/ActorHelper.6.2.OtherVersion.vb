Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Decimator

' Members of ActorHelper.6.2 that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' Closes the OWL model.
        ''' </summary>
        Public Shared Sub CloseOwlModel(owlModel As Int64)
            ' Close model
            GeometryKernel.SaveOwlModelToMemoryBuffer(owlModel)
            ' The model is saved to the memory buffer before closing, because closing releases the
            ' handle.
            GeometryKernel.CloseModel(owlModel)
        End Sub

End Class
End Namespace
