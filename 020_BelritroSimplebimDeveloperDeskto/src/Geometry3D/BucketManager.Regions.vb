Imports Belritro.Simplebim.Developer.Core.DataCube

Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.IfcEntityClasses
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Vectors
Namespace Geometry3D

Partial Public Class BucketManager
#Region "Fields"
    
#End Region

#Region "Querying related methods"

#End Region


#Region "Setting and getting parent more culling properties"





#End Region


End Class
End Namespace
