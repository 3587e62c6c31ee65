' Declares the notifications that the partial Model class exposes for changes to its row groups
' and to the 3D geometry and transformation of actors; each event takes its handler signature from
' its own delegate type.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.CodeDom
Imports System.Runtime.Serialization.Formatters.Binary
Imports Belritro.Simplebim.Developer.Core.DataCube.Common
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.SpatialMap
Imports Belritro.Simplebim.Developer.Core.General
Imports Belritro.Simplebim.Developer.Core.Tow

Namespace DataModel
    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IComparable(Of Model)

        ''' <summary>
        ''' Row-group events cover row membership, the collect-from-child-groups setting, property
        ''' values, rules and categories, each as its own event.
        ''' </summary>
        Public Event RowGroupRowsSet As RowGroupRowsSetEventHandler

        ''' <summary>
        ''' Clearing rows is a separate event from setting them, so handlers that need both must
        ''' subscribe to each.
        ''' </summary>
        Public Event RowGroupRowsCleared As RowGroupRowsClearedEventHandler

        Public Event RowGroupCollectRowsFromChildGroupsChanged As RowGroupCollectRowsFromChildGroupsChangedEventHandler

        Public Event RowGroupPropertyValueChanged As RowGroupPropertyValueChangedEventHandler

        Public Event RowGroupRuleChanged As RowGroupRuleChangedEventHandler

        Public Event RowGroupCategoryAdded As RowGroupCategoryAddedEventHandler

        Public Event RowGroupCategoryRemoved As RowGroupCategoryRemovedEventHandler

        ''' <summary>
        ''' Geometry and transformation changes are distinct events, so a handler subscribes to each
        ''' one separately.
        ''' </summary>
        Public Event Actor3DGeometryChanged As Actor3DGeometryChangedEventHandler

        Public Event Actor3DTransformationChanged As Actor3DTransformationChangedEventHandler
    End Class
End Namespace
