Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' Members of Bucket3D.2 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        ''' <summary>
        ''' When nothing is highlighted, motherRows is left unchanged and False is returned.
        ''' </summary>
        Public Function TryGetMotherRowsForHighlighted(ByRef motherRows As RowViewCollection) As Boolean

            If Not HasHighlightedObjects() Then
                Return False
            End If

            motherRows = DirectCast(getModel().GetMotherRows(highlightedObjects), RowViewCollection)

            Return True

        End Function

End Class
End Namespace
