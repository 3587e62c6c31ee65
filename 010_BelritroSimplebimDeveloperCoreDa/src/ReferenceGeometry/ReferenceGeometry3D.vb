' Holds the 3D reference geometry's actors, geometry nodes and tessellated geometry, each created
' in Initialize with this instance as owner. Actors that share geometry are found by matching
' geometry node keys. Actor changes are passed on to every model in DatamodelReferences. The unit
' helpers move points and transformation matrices between this geometry's LengthUnit and a model's
' or caller's unit.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.TesselatedGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

Namespace ReferenceGeometry
    Partial Public NotInheritable Class ReferenceGeometry3D
        Inherits ReferenceGeometryBase

        'fields - private
        Private fActors As Actor3DCollection
        Private fNodes As Geometry3DNodeCollection
        Private fTesselatedGeometry As TesselatedGeometry3DCollection
        Private fVerticesHaveNormals As Boolean
        Private fGeometryStorageType As GeometryStorageType
        Private fIsDisposed As Boolean

        ''' <summary>
        ''' Until this runs, the collection fields are Nothing and Actors, Nodes, TesselatedGeometry
        ''' and IsEmpty would fail. It is the only place the normals flag is set, and it resets the
        ''' storage type to Default.
        ''' </summary>
        Private Sub Initialize(
            verticesHaveNormals As Boolean)
            Me.fVerticesHaveNormals = verticesHaveNormals
            fActors = New Actor3DCollection(Me)
            fNodes = New Geometry3DNodeCollection(Me)
            fTesselatedGeometry = New TesselatedGeometry3DCollection(Me)
            fGeometryStorageType = GeometryStorageType.Default
        End Sub

        Public ReadOnly Property VerticesHaveNormals As Boolean
            Get
                Return Me.fVerticesHaveNormals
            End Get
        End Property





        Public ReadOnly Property LargestVertexCount As Integer
            Get
                Return Me.TesselatedGeometry.LargestVertexCount
            End Get
        End Property

        Friend ReadOnly Property TesselatedGeometry As TesselatedGeometry3DCollection
            Get
                Return Me.fTesselatedGeometry
            End Get
        End Property

        Public ReadOnly Property Actors As Actor3DCollection
            Get
                Return Me.fActors
            End Get
        End Property

        ''' <summary>
        ''' This is a linear scan with a new list built on each call, so the cost grows with the
        ''' actor count. The seed itself is included whenever it is in Actors. An empty result is
        ''' returned, not Nothing, when no key matches.
        ''' </summary>
        Default Public ReadOnly Property ActorsWithSharedGeometry(
                seed As Actor3D) As ReadOnlyCollection(Of Actor3D)
            Get
                Dim result As New List(Of Actor3D)
                For Each a As Actor3D In Me.fActors
                    If a.GeometryNodeKey = seed.GeometryNodeKey Then
                        result.Add(a)
                    End If
                Next
                Return result.AsReadOnly
            End Get
        End Property


        ''' <summary>
        ''' Always reports Modified, whereas NotifyActorChangeOccurred passes the caller's reason
        ''' through to each model.
        ''' </summary>
        Friend Sub NotifyGeometryChangeOccurred(
            actor As Actor3D)
            For Each m As Model In Me.DatamodelReferences
                m.OnActor3DGeometryChanged(actor, ActorChangeType.Modified)
            Next
        End Sub

        Friend Sub NotifyActorChangeOccurred(
            actor As Actor3D,
            reason As ActorChangeType)
            For Each m As Model In Me.DatamodelReferences
                m.OnActor3DGeometryChanged(actor, reason)
            Next
        End Sub

        Public ReadOnly Property Nodes As Geometry3DNodeCollection
            Get
                Return Me.fNodes
            End Get
        End Property

        ''' <summary>
        ''' True only when actors, nodes and tessellated geometry are all empty; a single node alone
        ''' makes it False.
        ''' </summary>
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.fActors.Count = 0 AndAlso
                    Me.fNodes.Count = 0 AndAlso
                    Me.fTesselatedGeometry.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Converts from this geometry's LengthUnit into the given model's length unit and returns
        ''' a clone.
        ''' </summary>
        Public Function GetPoint3DDoubleInModelUnits(
                    item As Point3DDouble,
                    model As Model) As Point3DDouble
            Return item.Clone(Me.LengthUnit, model.Units.LengthUnit)
        End Function

        ''' <summary>
        ''' Builds a new Matrix4 from item's elements and converts that one through the in-place
        ''' routine below.
        ''' </summary>
        Public Function GetTransformationInReferenceGeometryUnits(
                item As Matrix4,
                fromUnit As LengthUnit) As Matrix4
            Dim result As New Matrix4(item.Get())
            Me.ConvertTransformationToReferenceGeometryUnits(result, fromUnit)
            Return result
        End Function

        Public Sub ConvertTransformationToReferenceGeometryUnits(
                item As Matrix4,
                fromUnit As LengthUnit)
            ' When the units match, the matrix is left untouched. Otherwise only elements 12, 13
            ' and 14 are converted as lengths, and the rest are left as they are. For example,
            ' with fromUnit millimetres and LengthUnit metres, 2500 becomes 2.5.
            If Not Me.LengthUnit = fromUnit Then
                item.Get()(12) = Application.UnitUtility.ConvertMeasureValue(item.Get()(12), fromUnit, Me.LengthUnit)
                item.Get()(13) = Application.UnitUtility.ConvertMeasureValue(item.Get()(13), fromUnit, Me.LengthUnit)
                item.Get()(14) = Application.UnitUtility.ConvertMeasureValue(item.Get()(14), fromUnit, Me.LengthUnit)
            End If
        End Sub


    End Class
End Namespace
