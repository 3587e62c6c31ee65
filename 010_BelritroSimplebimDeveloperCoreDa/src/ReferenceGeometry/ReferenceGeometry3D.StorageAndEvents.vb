' Holds the storage, counting and event side of a 3D reference geometry, plus part of its abstract
' base class. The constructor sets up the base key and unit, caches the inherited actor collection
' and creates a store bound to this geometry. The triangle and shared-geometry counts are summed
' over that cached collection. The storage type can change only while there are no actors, and a
' Default setting defers to the parent cube. Actor changes reach subscribers through
' OnActorGeometryChanged unless events are suspended, and DisposeChild releases the actors and the
' store only once.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

#End Region ' Imports

Namespace ReferenceGeometry

  ''' <summary>
  ''' Represents reference geometry that can be linked to actors.
  ''' </summary>
  Partial Public NotInheritable Class ReferenceGeometry3D
    Inherits ReferenceGeometryBase

    Public Delegate Sub ActorGeometryChangedEventHandler(ByVal sender As ReferenceGeometry3D, ByVal e As ActorGeometryChangedEventArgs)

    ''' <summary>
    ''' Friend constants let other code in the assembly use the same spelling; each parameter name
    ''' is its column name with an @ prefix.
    ''' </summary>
    Friend Const KeyValueColumnName As String = "KeyValue"
    Friend Const RecordOrderColumnName As String = "RecordOrder"
    Friend Const KeyValueParameterName As String = "@KeyValue"
    Friend Const RecordOrderParameterName As String = "@RecordOrder"
    Friend Const KeyValueIndexName As String = "RefGeom3DKeyValueIndex"
    Friend Const DataColumnName As String = "Data"
    Friend Const DataParameterName As String = "@Data"

#Region "Constructors"

    Friend Sub New(ByVal parent As ReferenceGeometryCollection, ByVal lengthUnit As Units.LengthUnit, ByVal verticesHaveNormals As Boolean, Optional ByVal keyValue As Integer = -1)
      ' A key of -1 takes a new key; a stream reader passes the stored one. Both halves of the
      ' class (ReferenceGeometry3D.vb's nodes and actors, this file's storage) share one actor set.
      MyBase.New(parent, lengthUnit, keyValue)
      Initialize(verticesHaveNormals)
      _verticesHaveNormals = verticesHaveNormals
      _actors = Actors
      ' Each geometry gets its own store built around this instance; DisposeChild disposes it.
      _storage = New ReferenceGeometryStorage.Geometry3DStore(Me)
      ' Default means the parent cube decides; see GeometryStorageTypeResolved.
      _geometryStorageType = GeometryStorageType.Default
    End Sub

#End Region ' Constructors

#Region "Properties"


    Private _verticesHaveNormals As Boolean


    Public ReadOnly Property TriangleCount() As Integer
      Get

        ' Recomputed on every read and is zero with no actors; actors with 12 and 30 triangles
        ' give 42.
        Dim total As Integer = 0

        For Each a As Actor3D In _actors
          total += a.TriangleCount
        Next

        Return total

      End Get
    End Property

    Private _geometryStorageType As GeometryStorageType

    ''' <summary>
    ''' Gets or sets the geometry storage type.
    ''' </summary>
    ''' <value>The geometry storage type.</value>
    Public Property GeometryStorageType As GeometryStorageType
      Get
        Return _geometryStorageType
      End Get
      Set(value As GeometryStorageType)

        ' Changing the type is refused once actors exist, so set it before any actor is added.
        If Me.Actors.Count > 0 Then
          Throw New InvalidOperationException("Cannot set geometry storage type if geometry is already in use.")
        Else
          _geometryStorageType = value
        End If

      End Set
    End Property

    ''' <summary>
    ''' Gets the resolved geometry storage type.
    ''' </summary>
    ''' <value>The resolved geometry storage type.</value>
    Public ReadOnly Property GeometryStorageTypeResolved As GeometryStorageType
      Get

        ' With Default the cube's resolved type is returned; with any explicit type, that type is
        ' returned unchanged.
        If _geometryStorageType = GeometryStorageType.Default Then
          Return Me.Parent.Cube.ReferenceGeometryStorageTypeResolved
        Else
          Return _geometryStorageType
        End If

      End Get
    End Property

    ''' <summary>
    ''' Gets the largest count of primitives in one actor.
    ''' </summary>
    ''' <value>The largest count of primitives in one actor.</value>
    Public ReadOnly Property LargestTriangleCount As Integer
      Get
        ' Comes from the store rather than from a loop over the actors, unlike TriangleCount.
        Return Me.Storage.LargestTriangleCount
      End Get
    End Property


    Private _storage As ReferenceGeometryStorage.Geometry3DStore

    Friend ReadOnly Property Storage() As ReferenceGeometryStorage.Geometry3DStore
      Get
        Return _storage
      End Get
    End Property

    Private _actors As Actor3DCollection



    Public ReadOnly Property ActorsWithSharedGeometryCount(ByVal seed As Actor3D) As Integer
      Get

        ' Counts every actor whose GeometryItemkey equals the seed's, including the seed itself if
        ' it is in the collection; three actors where the seed and one other share a key give 2.
        Dim count As Integer = 0

        For Each a As Actor3D In Me._actors
          If a.GeometryItemkey = seed.GeometryItemkey Then
            count = count + 1
          End If
        Next

        Return count

      End Get
    End Property

#End Region ' Properties

#Region "Actions"

    ''' <summary>
    ''' A plain flag, not a counter: one ResumeEvents undoes any number of SuspendEvents calls.
    ''' </summary>
    Private _eventsSuspended As Boolean

    Public Sub SuspendEvents()
      _eventsSuspended = True
    End Sub

    Public Sub ResumeEvents()
      _eventsSuspended = False
    End Sub

    Public ReadOnly Property EventsSuspended() As Boolean
      Get
        Return _eventsSuspended
      End Get
    End Property

    Public Event ActorGeometryChanged As ActorGeometryChangedEventHandler

    Friend Sub OnActorGeometryChanged(ByVal actor As Actor3D)

      ' Changes made while suspended are dropped, not queued, so none are raised later on resume.
      If _eventsSuspended Then
        Return
      End If

      RaiseEvent ActorGeometryChanged(Me, New ActorGeometryChangedEventArgs(actor))

    End Sub


#End Region ' Actions

#Region "Cleanup (Dispose, Finalize)"

    Private _disposed As Boolean

    Protected Overrides Sub DisposeChild()

      ' The flag makes repeat calls do nothing, which matters because the fields below are cleared
      ' to Nothing.
      If _disposed = False Then

        _actors.Dispose()
        _actors = Nothing
        _storage.Dispose()
        _storage = Nothing
        _disposed = True

      End If

    End Sub

#End Region ' Cleanup (Dispose, Finalize)

  End Class

  Partial Public MustInherit Class ReferenceGeometryBase
    Implements IComparable(Of ReferenceGeometryBase)

#Region "Constructors"

    Friend Sub New(ByVal parent As ReferenceGeometryCollection, ByVal lengthUnit As Units.LengthUnit)
      ' Passes -1, the same value the derived constructor's optional key defaults to.
      Me.New(parent, lengthUnit, -1)
    End Sub


#End Region ' Constructors

#Region "Properties"

    Public ReadOnly Property Key() As ReferenceGeometryKey
      Get
        ' A new key object wraps the integer on each read; Friend code can use KeyValue for the
        ' raw integer.
        Dim result As New ReferenceGeometryKey(_key)
        Return result
      End Get
    End Property


    Public ReadOnly Property LengthUnit As Units.LengthUnit
      Get
        Return _lengthUnit
      End Get
    End Property

    Friend ReadOnly Property Parent() As ReferenceGeometryCollection
      Get
        Return _parent
      End Get
    End Property

    Friend ReadOnly Property KeyValue() As Integer
      Get
        Return _key
      End Get
    End Property

    Private Shared _nextCounterValue As Integer

    Friend ReadOnly Property DatamodelReferences() As List(Of DataModel.Model)
      Get
        ' The models linked through AddModel (ReferenceGeometry.vb's half of this class).
        Return _models
      End Get
    End Property

    ''' <summary>
    ''' The hash and Equals both depend only on _key, so instances with the same key are equal and
    ''' hash alike.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return _key.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean

      ' Nothing also fails this type test, so Equals(Nothing) returns False.
      If TypeOf obj IsNot ReferenceGeometryBase Then
        Return False
      Else
        Return _key.Equals(DirectCast(obj, ReferenceGeometryBase)._key)
      End If

    End Function



    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return _isDisposed
      End Get
    End Property

#End Region ' Properties

#Region "Actions"


#End Region 'Actions

#Region "Cleanup (Dispose, Finalize)"



    ''' <summary>
    ''' Each derived type releases its own resources here; ReferenceGeometry3D disposes its actors
    ''' and its store.
    ''' </summary>
    Protected MustOverride Sub DisposeChild()

#End Region ' Cleanup (Dispose, Finalize)

  End Class

End Namespace
