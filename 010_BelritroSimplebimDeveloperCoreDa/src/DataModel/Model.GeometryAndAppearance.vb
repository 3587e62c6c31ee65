' Gives the model its 3D geometry offset, its actor lookups into 2D and 3D reference geometry, and
' per-row maps that link geometry nodes to rows by integer key value. These maps are created
' lazily, dropped when a row unregisters, and can be copied in from another model through a
' row-remapping table. The model also sits in an appearance chain: its own 2D or 3D override is
' resolved first, and the cube fills in whatever is still undefined. Equality, hashing and
' ordering all go by the model's key value alone.
Imports System.Collections.Generic
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of Model)

    ''' <summary>
    ''' Compared with the matching field of another model before any node maps are merged.
    ''' </summary>
    Private gBQmknJtyu As Integer
    Private _appearance3DOverride As Appearance3D
    ''' <summary>
    ''' Compared together with the field above; both must match for a merge to copy anything.
    ''' </summary>
    Private AB5mQjy8MS As Integer
    Private _appearance2DOverride As Appearance2D
    Private _isDisposed As Boolean

    ' The model's 3D geometry offset and its geometry-node-to-row maps (by row key value): the fields Model.ActorReferences.vb/.GeometryAndAppearance.vb read,
    ' declared in no piece.
    Private _geometry3DOffset As Vector3 = New Vector3(0, 0, 0)
    ''' <summary>
    ''' Holds one map per row, keyed by the row's key value and filled lazily by
    ''' GetOrAddGeometryNodeToRowMap.
    ''' </summary>
    Private _geometryNodeToRowMaps As New Dictionary(Of Integer, GeometryNodeToRowMap)

    ''' <summary>
    ''' Both the getter and the setter refuse to run once the model is disposed.
    ''' </summary>
    Public Property Geometry3DOffset As Vector3
        Get
            Me.ThrowIfDisposed()
            Return _geometry3DOffset
        End Get
        Set(value As Vector3)
            Me.ThrowIfDisposed()
            _geometry3DOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False, without throwing, when the model has no 3D reference geometry.
    ''' </summary>
    Public Function IsActor3DKeyValue(keyValue As Integer) As Boolean
        If HasReferenceGeometry3D Then
            Return ReferenceGeometry3D.Actors.ContainsKeyValue(keyValue)
        End If
        Return False
    End Function

    ''' <summary>
    ''' When there is no 3D reference geometry, item is left as the caller passed it and False is
    ''' returned.
    ''' </summary>
    Public Function TryGetActor3DByKeyValue(keyValue As Integer, ByRef item As Actor3D) As Boolean
        If HasReferenceGeometry3D Then
            Return ReferenceGeometry3D.Actors.TryGetActor(keyValue, item)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The 2D actor set is queried with Contains, whereas the 3D set uses ContainsKeyValue; both
    ''' take the same integer key value.
    ''' </summary>
    Public Function IsActor2DKeyValue(keyValue As Integer) As Boolean
        If HasReferenceGeometry2D Then
            Return ReferenceGeometry2D.Actors.Contains(keyValue)
        End If
        Return False
    End Function

    Public Function TryGetActor2DByKeyValue(keyValue As Integer, ByRef item As Actor2D) As Boolean
        If HasReferenceGeometry2D Then
            Return ReferenceGeometry2D.Actors.TryGetActor(keyValue, item)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts the row pairs to key-value pairs and delegates to the integer overload. Two rows
    ''' with the same key value make Dictionary.Add throw ArgumentException.
    ''' </summary>
    Public Sub MergeGeometryNodeToRowMap(otherModel As Model, mergeMap As Dictionary(Of Row, Row))
        Dim keyValueMap As New Dictionary(Of Integer, Integer)()
        For Each pair As KeyValuePair(Of Row, Row) In mergeMap
            keyValueMap.Add(pair.Key.KeyValue, pair.Value.KeyValue)
        Next
        MergeGeometryNodeToRowMap(otherModel, keyValueMap)
    End Sub

    ''' <summary>
    ''' Copies the other model's node maps into this one, remapping row key values through mergeMap.
    ''' For example, if the other model has a map under row 5 holding {10→5, 11→7} and mergeMap is
    ''' {5→20, 7→21}, this model gains a map under 20 holding {10→20, 11→21}. If 7 were absent from
    ''' mergeMap, node 11 would be dropped. Maps whose own row is absent from mergeMap are skipped
    ''' entirely.
    ''' </summary>
    Public Sub MergeGeometryNodeToRowMap(otherModel As Model, mergeMap As Dictionary(Of Integer, Integer))
        Dim rowKeyValue As Integer
        Dim map As GeometryNodeToRowMap
        Dim mergedRowKeyValue As Integer
        ' When either field differs between the two models, the call returns without merging
        ' anything and without signalling it.
        If otherModel.AB5mQjy8MS = AB5mQjy8MS AndAlso otherModel.gBQmknJtyu = gBQmknJtyu Then
            For Each pair As KeyValuePair(Of Integer, GeometryNodeToRowMap) In otherModel._geometryNodeToRowMaps
                If mergeMap.TryGetValue(pair.Key, rowKeyValue) Then
                    map = New GeometryNodeToRowMap()
                    For Each nodePair As KeyValuePair(Of Integer, Integer) In pair.Value
                        If mergeMap.TryGetValue(nodePair.Value, mergedRowKeyValue) Then
                            map.AddOrReplace(nodePair.Key, mergedRowKeyValue)
                        End If
                    Next
                    ' Add throws ArgumentException if this model already holds a map under the
                    ' remapped row key.
                    _geometryNodeToRowMaps.Add(rowKeyValue, map)
                End If
            Next
        End If
    End Sub

    Friend ReadOnly Property HasGeometryNodeToRowMap(rowKeyValue As Integer) As Boolean
        Get
            Return _geometryNodeToRowMaps.ContainsKey(rowKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Creates and stores an empty map on first request, so later calls for the same row return
    ''' that same instance.
    ''' </summary>
    Friend Function GetOrAddGeometryNodeToRowMap(rowKeyValue As Integer) As GeometryNodeToRowMap
        Dim map As GeometryNodeToRowMap = Nothing
        If Not _geometryNodeToRowMaps.TryGetValue(rowKeyValue, map) Then
            map = New GeometryNodeToRowMap()
            _geometryNodeToRowMaps.Add(rowKeyValue, map)
        End If
        Return map
    End Function

    ''' <summary>
    ''' Returns False when the row had no map, so removing twice is harmless.
    ''' </summary>
    Friend Function RemoveGeometryNodeToRowMap(rowKeyValue As Integer) As Boolean
        Return _geometryNodeToRowMaps.Remove(rowKeyValue)
    End Function

    ''' <summary>A disposed row (Row.DisposeInternal) leaves the model: its geometry node map, kept under its key, goes.</summary>
    Friend Sub UnregisterRow(row As Row)
        RemoveGeometryNodeToRowMap(row.KeyValue)
    End Sub

    ''' <summary>
    ''' On a miss, Dictionary.TryGetValue sets map to Nothing and returns False.
    ''' </summary>
    Friend Function TryGetGeometryNodeToRowMap(rowKeyValue As Integer, ByRef map As GeometryNodeToRowMap) As Boolean
        Return _geometryNodeToRowMaps.TryGetValue(rowKeyValue, map)
    End Function

#Region "Implementation of IWithAppearance3D"

    ''' <inheritdoc/>
    Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
        Get
            Me.ThrowIfDisposed()
            ' A model always reports a 3D parent, and that parent is the cube.
            Return True
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
        Get
            Me.ThrowIfDisposed()
            Return Cube
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property HasAppearance3DOverride As Boolean Implements IWithAppearance3D.HasAppearance3DOverride
        Get
            Me.ThrowIfDisposed()
            Return _appearance3DOverride IsNot Nothing
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property Appearance3DOverride As Appearance3D Implements IWithAppearance3D.Appearance3DOverride
        Get
            Me.ThrowIfDisposed()
            Return _appearance3DOverride
        End Get
    End Property

    ''' <inheritdoc/>
    Public Sub SetAppearance3DOverride(key As String) Implements IWithAppearance3D.SetAppearance3DOverride
        ' The key is validated before the old override is cleared, so a failing call leaves the
        ' current override in place.
        Me.ThrowIfDisposed()
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentException("The key must not be empty", "key")
        End If
        If Not Cube.Appearances3D.ContainsKey(key) Then
            Throw New ArgumentException($"The key '{key}' has no corresponding 3D appearance", "key")
        End If
        RemoveAppearance3DOverride()
        _appearance3DOverride = Cube.Appearances3D.Item(key)
    End Sub

    ''' <inheritdoc/>
    Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
        Me.ThrowIfDisposed()
        ' Clearing with no override set does nothing; only the disposed check can throw.
        If _appearance3DOverride IsNot Nothing Then _appearance3DOverride = Nothing
    End Sub



    ''' <inheritdoc/>
    Public Function GetAppearance3DInfo() As Appearance3DInfo Implements IWithAppearance3D.GetAppearance3DInfo
        ' The disposed check is reached indirectly, through HasAppearance3DOverride inside the
        ' resolve step.
        Dim info As New Appearance3DInfo()
        ResolveAppearance3DInfo(info)
        Return info
    End Function

    ''' <inheritdoc/>
    Friend Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo) Implements IWithAppearance3D.ResolveAppearance3DInfo
        ' The override is consulted first, and the cube is asked only for what the info still
        ' leaves undefined. With no override, everything comes from the cube.
        If HasAppearance3DOverride Then
            Appearance3DOverride.ResolveInfo(info)
        End If
        If Not info.DefinesAll Then
            Appearance3DParent.ResolveAppearance3DInfo(info)
        End If
    End Sub

#End Region

#Region "Implementation of IWithAppearance2D"

    ''' <inheritdoc/>
    Public ReadOnly Property HasAppearance2DParent As Boolean Implements IWithAppearance2D.HasAppearance2DParent
        Get
            ' As in 3D, the 2D parent is always the cube.
            Me.ThrowIfDisposed()
            Return True
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property Appearance2DParent As IWithAppearance2D Implements IWithAppearance2D.Appearance2DParent
        Get
            Me.ThrowIfDisposed()
            Return Cube
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property HasAppearance2DOverride As Boolean
        Get
            Me.ThrowIfDisposed()
            Return _appearance2DOverride IsNot Nothing
        End Get
    End Property

    ''' <inheritdoc/>
    Public ReadOnly Property Appearance2DOverride As Appearance2D
        Get
            Me.ThrowIfDisposed()
            Return _appearance2DOverride
        End Get
    End Property

    ''' <inheritdoc/>
    Public Sub SetAppearance2DOverride(key As String) Implements IWithAppearance2D.SetAppearance2DOverride
        ' This applies the same validate-then-replace order as SetAppearance3DOverride, here
        ' against the cube's 2D appearances.
        Me.ThrowIfDisposed()
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentException("The key must not be empty", "key")
        End If
        If Not Cube.Appearances2D.ContainsKey(key) Then
            Throw New ArgumentException($"The key '{key}' has no corresponding 2D appearance", "key")
        End If
        RemoveAppearance2DOverride()
        _appearance2DOverride = Cube.Appearances2D.Item(key)
    End Sub

    ''' <inheritdoc/>
    Public Sub RemoveAppearance2DOverride() Implements IWithAppearance2D.RemoveAppearance2DOverride
        Me.ThrowIfDisposed()
        If _appearance2DOverride IsNot Nothing Then _appearance2DOverride = Nothing
    End Sub

    ''' <inheritdoc/>
    Public Function GetAppearance2DInfo() As Appearance2DInfo Implements IWithAppearance2D.GetAppearance2DInfo
        Dim info As New Appearance2DInfo()
        ResolveAppearance2DInfo(info)
        Return info
    End Function

    ''' <inheritdoc/>
    Friend Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo) Implements IWithAppearance2D.ResolveAppearance2DInfo
        ' This mirrors the 3D resolution: the 2D override fills the info first, then the cube
        ' fills in only if DefinesAll is still False.
        If HasAppearance2DOverride Then
            Appearance2DOverride.ResolveInfo(info)
        End If
        If Not info.DefinesAll Then
            Appearance2DParent.ResolveAppearance2DInfo(info)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' It hashes the same key value that Equals and CompareTo use, so equal models always share a
    ''' hash code.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _keyValue.GetHashCode()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Any object that is not a Model, including Nothing, compares unequal.
        If TypeOf obj Is Model Then
            Return _keyValue.Equals(DirectCast(obj, Model)._keyValue)
        End If
        Return False
    End Function

    Public Function CompareTo(other As Model) As Integer Implements IComparable(Of Model).CompareTo
        Return _keyValue.CompareTo(other._keyValue)
    End Function

    ''' <summary>
    ''' The disposed check is skipped here, so the state can still be read after disposal.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

End Class
End Namespace
