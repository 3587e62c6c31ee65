Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

    ''' <summary>
    ''' Every level that implements IWithAppearance3D (cube, model, table, row, model view, table
    ''' view, row view) has HasAppearance3DOverride and Appearance3DOverride, but the interface does
    ''' not name them. Callers that hold a level only as IWithAppearance3D (Appearance3DParent, in
    ''' the IFC layers' SpatialElementsTemplate) read them through these.
    ''' </summary>
    Public Module Appearance3DOverrideExtensions

        <Extension()>
        Public Function HasAppearance3DOverride(ByVal level As IWithAppearance3D) As Boolean
            Return CObj(level).HasAppearance3DOverride
        End Function

        <Extension()>
        Public Function Appearance3DOverride(ByVal level As IWithAppearance3D) As Appearance3D
            Return CObj(level).Appearance3DOverride
        End Function

    End Module

End Namespace
