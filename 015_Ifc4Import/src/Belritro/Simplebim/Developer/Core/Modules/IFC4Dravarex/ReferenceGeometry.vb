' Two plain holder classes: one pairs a 3D geometry node with its appearances keyed by node key,
' the other bundles a 3D branch node, a 2D branch node and a data model row.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry


Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
    Public Class IdenticalNode

        ''' <summary>
        ''' Stores both arguments as given, with no Nothing checks.
        ''' </summary>
        Public Sub New(node As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Geometry3DNodeBase, nodeAppearances As Dictionary(Of Geometry3DNodeKey, Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Appearance3D))
            Me.Node = node
            Me.NodeAppearances = nodeAppearances
        End Sub

        Public Property Node As Geometry3DNodeBase

        Public Property NodeAppearances As Dictionary(Of Geometry3DNodeKey, Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Appearance3D)


    End Class


    ''' <summary>
    ''' Has no constructor, so each property stays Nothing until a caller sets it.
    ''' </summary>
    Public Class MappedItemInfo

        Public Property Node As Geometry3DBranchNode

        Public Property FirstRow As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row

        Public Property Node2D As Geometry2DBranchNode

    End Class

End Namespace
