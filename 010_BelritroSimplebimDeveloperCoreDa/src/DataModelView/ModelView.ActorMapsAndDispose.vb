' Maps 3D and 2D actor keys to the RowViews registered for them, answers appearance lookups and
' filters actor lists against those maps, sets or removes per-row 3D appearance overrides, and
' tears the view down. _actor3DRows and _actor2DRows are filled through AddToActor3DMap and
' AddToActor2DMap and are read by the lookup and filter methods. Those methods call CheckDisposed
' first, so once Dispose has set the maps to Nothing they throw ObjectDisposedException instead of
' touching a null dictionary. Equality, hashing and ordering of views all depend on _Guid alone.
Namespace DataModelView

  Partial Public MustInherit Class ModelView
    Implements IDisposable
    Implements ReferenceGeometry.IWithAppearance3D
    Implements ReferenceGeometry.IWithAppearance2D
    Implements IComparable(Of ModelView)

#Region "PROPERTIES"
    Private _Guid As Guid ' cannot be read only because of deserialization from xml

#Region "INSCOPE TABLES"
    Private _MapTableIdToRowViewIndex As Dictionary(Of Integer, Integer) ' Index of a loaded RowView in _Rows. Does not necessarily mean that the object is loaded!
    Private _MapNameToTableId As Dictionary(Of Integer, Integer) ' Translation between _Rows index and table ID. The table might be loaded or not.
#End Region

#Region "INSCOPE GROUPS"
#End Region

    Private _Appearance3DDefault As ReferenceGeometry.Appearance3D

#End Region

#Region "Actor <-> Object Collections"

    ''' <summary>
    ''' Collects the distinct mother rows of a set of 3D actors. Each key is resolved through
    ''' GetActor3DMotherRow, and keys that resolve to Nothing are skipped. A row reached from
    ''' several actors is added only once because membership is checked by KeyValue. For example,
    ''' three actors where two share a mother row yield two rows.
    ''' </summary>
    Public Function GetActor3DMotherRows(actors As Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection) As RowViewCollection
      CheckDisposed()
      GetActor3DMotherRows = New RowViewCollection
      Dim actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor3DKey
      For Each actorKey In actors
        Dim rv As RowView = GetActor3DMotherRow(actorKey)
        If rv IsNot Nothing Then
          If Not GetActor3DMotherRows.Contains(rv.KeyValue) Then
            GetActor3DMotherRows.Add(rv)
          End If
        End If
      Next
    End Function

    ''' <summary>
    ''' Same collection of distinct mother rows as the 3D variant, but for 2D actor keys.
    ''' </summary>
    Public Function GetActor2DMotherRows(actors As Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection) As RowViewCollection
      CheckDisposed()
      GetActor2DMotherRows = New RowViewCollection
      Dim actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor2DKey
      For Each actorKey In actors
        Dim rv As RowView = GetActor2DMotherRow(actorKey)
        If rv IsNot Nothing Then
          If Not GetActor2DMotherRows.Contains(rv.KeyValue) Then
            GetActor2DMotherRows.Add(rv)
          End If
        End If
      Next
    End Function

#End Region

#Region "Appearance3D"
    ''' <param name="color">It is up to the caller to check whether the color is hidden before the call (using the Settings property.</param>
    Public Overridable Function TryGetActor3DColor(actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor3DKey, ByRef color As System.Drawing.Color) As Boolean
      CheckDisposed()
      Dim rv As RowView = Nothing
      ' The map is keyed by the row's KeyValue, so an actor is found only when its Value equals
      ' that key. On a miss the method returns False and leaves color unchanged.
      If _actor3DRows.TryGetValue(actorKey.Value, rv) Then
        TryGetActor3DColor = rv.TryGetAppearance3DColor(color)
      Else
        TryGetActor3DColor = False
      End If
    End Function

    ''' <param name="transparency">It is up to the caller to check whether the transparency is hidden before the call (using the Settings property.</param>
    Public Overridable Function TryGetActor3DTransparency(actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor3DKey, ByRef transparency As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Transparency) As Boolean
      CheckDisposed()
      Dim rv As RowView = Nothing
      ' Same lookup as the colour query; a miss returns False and leaves transparency unchanged.
      If _actor3DRows.TryGetValue(actorKey.Value, rv) Then
        TryGetActor3DTransparency = rv.TryGetAppearance3DTransparency(transparency)
      Else
        TryGetActor3DTransparency = False
      End If
    End Function

    Public Overridable Function TryGetActor2DAppearance(actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor2DKey, ByRef info As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Appearance2DInfo) As Boolean
      CheckDisposed()
      Dim rv As RowView = Nothing
      If _actor2DRows.TryGetValue(actorKey.Value, rv) Then
        ' Unlike the 3D lookups, any registered 2D actor reports True, and info is whatever
        ' GetAppearance2DInfo returns for its row.
        TryGetActor2DAppearance = True
        info = rv.GetAppearance2DInfo()
      Else
        TryGetActor2DAppearance = False
      End If
    End Function

    ''' <summary>
    ''' Keeps input order and passes each registered key to Add. Keys absent from _actor3DRows are
    ''' dropped, and empty input gives an empty collection.
    ''' </summary>
    Public Function FilterActors3D(actors As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor3DKey)) As Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
      CheckDisposed()
      FilterActors3D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection()
      For Each actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor3DKey In actors
        If _actor3DRows.ContainsKey(actorKey.Value) Then
          FilterActors3D.Add(actorKey)
        End If
      Next actorKey
    End Function

    ''' <summary>
    ''' Same filtering as FilterActors3D, against _actor2DRows.
    ''' </summary>
    Public Function FilterActors2D(actors As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor2DKey)) As Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
      CheckDisposed()
      FilterActors2D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection()
      For Each actorKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.Actor2DKey In actors
        If _actor2DRows.ContainsKey(actorKey.Value) Then
          FilterActors2D.Add(actorKey)
        End If
      Next actorKey
    End Function

    ''' <summary>
    ''' Registration uses the row's own KeyValue as the actor key, which is the value the lookups
    ''' later compare against actorKey.Value.
    ''' </summary>
    Friend Sub AddToActor3DMap(row As RowView)
      TryRegisterActorRow(row.KeyValue, row, _actor3DRows)
    End Sub

    Friend Sub AddToActor2DMap(row As RowView)
      TryRegisterActorRow(row.KeyValue, row, _actor2DRows)
    End Sub


    Public Function RemoveRowViewsAppearance3DOverride(
                                                      rows As IEnumerable(Of RowView)
                                                      ) As Integer
      ' Passing Nothing as the appearance selects the reset branch of
      ' SetRowViewsAppearance3DOverride.
      Return SetRowViewsAppearance3DOverride(Nothing, rows)
    End Function

    ''' <summary>
    ''' Returns how many rows actually changed. Rows that already carry the same override key are
    ''' skipped and not counted: setting key A on rows with overrides A, B and none changes two rows
    ''' and returns 2. OnRowViewAppearance3DOverrideChanged runs once after the loop, even when no
    ''' row changed.
    ''' </summary>
    Public Function SetRowViewsAppearance3DOverride(
                                                    appearance As ReferenceGeometry.Appearance3D,
                                                    rows As IEnumerable(Of RowView)
                                                   ) As Integer
      CheckDisposed()
      Dim changedRows As New RowViewCollection()
      For Each row As RowView In rows
        If appearance Is Nothing Then ' Reset appearance
          If row.HasAppearance3DOverride Then
            row.RemoveAppearance3DOverride()
            changedRows.Add(row)
          End If
        Else ' Set appearance
          If row.HasAppearance3DOverride Then
            ' Overrides are compared by Key, so a different Appearance3D instance with the same
            ' key counts as no change.
            If row.Appearance3DOverride.Key <> appearance.Key Then
              row.SetAppearance3DOverride(appearance.Key)
              changedRows.Add(row)
            End If
          Else
            row.SetAppearance3DOverride(appearance.Key)
            changedRows.Add(row)
          End If
        End If
      Next row
      OnRowViewAppearance3DOverrideChanged(appearance, changedRows)
      Return changedRows.Count
    End Function

#End Region

    ''' <summary>
    ''' Hashes on _Guid only, matching Equals, so two views with the same Guid land in the same hash
    ''' bucket.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return _Guid.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
      ' TypeOf is False for Nothing, so Equals(Nothing) returns False.
      If Not TypeOf obj Is ModelView Then
        Return False
      Else
        Return _Guid.Equals(DirectCast(obj, ModelView)._Guid)
      End If
    End Function

    Public Function CompareTo(other As ModelView) As Integer Implements IComparable(Of ModelView).CompareTo
      ' Orders views by Guid value, which has no relation to creation order or name.
      Return _Guid.CompareTo(other._Guid)
    End Function

#Region "ModelView Dispose"

    ''' <summary>
    ''' Override hook that runs before any field is released, so derived classes can still reach the
    ''' model, groups and maps here.
    ''' </summary>
    Protected Overridable Sub BeforeDispose()
    End Sub

    Private _Disposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return _Disposed
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Repeated calls return at once, so cleanup and the Disposed event happen only once.
      If IsDisposed Then Return
      BeforeDispose()
      If _FilteredInGroups IsNot Nothing Then
        _FilteredInGroups.Dispose()
        _FilteredInGroups = Nothing
      End If
      If _InScopeGroups IsNot Nothing Then
        _InScopeGroups.Clear()
        _InScopeGroups = Nothing
      End If
      If _inScopeTables IsNot Nothing Then
        _inScopeTables.Dispose()
        _inScopeTables = Nothing
      End If
      If Model IsNot Nothing Then
        ' Unregisters from the owning model's ModelViews list before the reference is dropped;
        ' after that the model no longer holds this view.
        Model.ModelViews.Remove(Me)
        _model = Nothing
      End If
      If _actor3DRows IsNot Nothing Then
        _actor3DRows.Clear()
        _actor3DRows = Nothing
      End If
      If _actor2DRows IsNot Nothing Then
        _actor2DRows.Clear()
        _actor2DRows = Nothing
      End If
      If myMetadata IsNot Nothing Then
        myMetadata.ClearItems()
        myMetadata = Nothing
      End If
      mySettings = Nothing
      _Appearance3DDefault = Nothing
      _tableClassifications = Nothing
      _MapTableIdToRowViewIndex = Nothing
      _MapNameToTableId = Nothing
      ' Leaves change events suspended and clears any pending change, so no change notification is
      ' raised from a disposed view.
      _ChangeEventsSuspended = True
      _ChangePending = False
      _PendingChange = Nothing
      ' The flag is set only after all cleanup, so CheckDisposed does not block the cleanup steps
      ' themselves, and subscribers see IsDisposed as True when Disposed fires.
      _Disposed = True
      RaiseEvent Disposed(Me, New EventArgs())
    End Sub

    Protected Sub CheckDisposed()
      ' Uses the runtime type name, so the exception names the concrete derived view.
      If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub

#End Region

#Region "Change Tracking"
    ''' <summary>
    ''' In this file these change-tracking fields are only reset by Dispose.
    ''' </summary>
    Private _ChangeEventsSuspended As Boolean
    Private _ChangePending As Boolean
    Private _PendingChange As ModelViewChangeEventArgs
#End Region

  End Class

End Namespace
