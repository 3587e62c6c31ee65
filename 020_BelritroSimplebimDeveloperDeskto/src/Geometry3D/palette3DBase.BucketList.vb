Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements Ribbon.IWithRibbonTab
    Implements Core.IWithModuleConfiguration


    ''' <summary>
    ''' Holds buckets indexed from zero. The view setup methods visit indices 0 to GetBucketCount()
    ''' - 1 and read each box through GetBoundingBox under ObjectFilter.
    ''' </summary>
    Private m_list_buckets As BucketManager










End Class

End Namespace
