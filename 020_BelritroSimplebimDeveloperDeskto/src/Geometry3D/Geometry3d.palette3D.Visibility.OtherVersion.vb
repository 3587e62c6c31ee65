Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double

' Members of Geometry3d.palette3D.Visibility from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Show all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub ShowAllObjects(ByVal render As Boolean)

            ' Reset the visibility
            _visibilityManager.ResetAllVisibilityRecursive(_engine3D)

            ' Render
            Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Hide object
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub HideObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)

            ' Set visibility
            _visibilityManager.SetHidden(_engine3D, rows)

            ' Render
            If render Then Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Ghost objects
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub GhostObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)
            _visibilityManager.SetGhost(_engine3D, rows)

            ' Passing False lets a caller apply several changes and refresh once at the end.
            If render = True Then
                Engine3D.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Ghost all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub GhostAllObjects(ByVal render As Boolean)

            ' Ghost all
            _visibilityManager.GhostAll(_engine3D)

            ' Render the engine
            If render Then Engine3D.refresh()

        End Sub

End Class
End Namespace
