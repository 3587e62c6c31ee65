Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnTypes
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Coding.Reader
Imports Belritro.simplebim.Developer.Core.DataCube.Coding.Writer
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IComparable(Of Model)

#Region "Fields"

    Private _Package As Cube
    Private _KeyInt As Integer
    Private _ModelIdentityCollection As ModelIdentityCollection
    Private _ModelClassificationCollection As ModelClassificationCollection
    Private _RowGroups As ModelRowGroupCollection
    Private _RowGroupCategories As ModelRowGroupCategoryCollection
    Private _ReferenceGeometryForcedKey As Integer
    Private _IsMarkedForDispose As Boolean
    Private _IsUpdating As Boolean
    Private _PendingChangeEventArgs As ModelChangeEventArgs

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets the length unit in which geometrical quantities of a model are dimensionalized.
    ''' </summary>
    Public Property LengthUnit As LengthUnit

#End Region


#Region "Reference Geometry"

    ''' <summary>
    ''' Adds a reference geometry of type <see cref="ReferenceGeometry3D"/> to the model.
    ''' </summary>
    ''' <param name="lengthUnit">The length unit of the reference geometry.</param>
    ''' <param name="verticesHaveNormals">Indicates whether the vertices of the <see cref="ReferenceGeometry3D"/> that will be added have normal vectors or not.</param>
    ''' <returns></returns>
    Public Function AddNewReferenceGeometry3D(ByVal lengthUnit As LengthUnit, ByVal verticesHaveNormals As Boolean) As ReferenceGeometry3D
        Me.EnsureUnMarkedForDispose()
        ' AddNew is cast to ReferenceGeometry3D. A result of any other type throws
        ' InvalidCastException.
        Dim _referenceGeometry As ReferenceGeometry3D = DirectCast(Me._Package.ReferenceGeometry3Ds.AddNew(ReferenceGeometryType.Geometry3D, lengthUnit, verticesHaveNormals), ReferenceGeometry3D)
        ' The key is kept so HasReferenceGeometry and ReferenceGeometry can resolve the geometry
        ' later. Each call replaces the previous key.
        Me._ReferenceGeometryForcedKey = _referenceGeometry.Key
        Return _referenceGeometry
    End Function

    ''' <summary>
    ''' Gets a value that indicates whether the model has a reference geometry.
    ''' </summary>
    Public ReadOnly Property HasReferenceGeometry As Boolean
        Get
            Me.EnsureUnMarkedForDispose()
            Return Me.ReferenceGeometryKey.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Gets the key of the reference geometry.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryKey As ReferenceGeometryKey
        Get
            Me.EnsureUnMarkedForDispose()
            Return New ReferenceGeometryKey(Me._ReferenceGeometryForcedKey)
        End Get
    End Property

    ''' <summary>
    ''' Gets the reference geometry of type <see cref="ReferenceGeometry3D"/>.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometry As ReferenceGeometry3D
        Get
            Me.EnsureUnMarkedForDispose()
            ' With no geometry this returns Nothing without touching the package collection.
            If Not Me.HasReferenceGeometry Then Return Nothing
            Return DirectCast(Me._Package.ReferenceGeometry3Ds(Me._ReferenceGeometryForcedKey), ReferenceGeometry3D)
        End Get
    End Property

#End Region

#Region "ReferencingActors"

    ''' <summary>
    ''' Primary key reverse lookup table Actor to row.
    ''' </summary>
    Private _ReferencingActors As Dictionary(Of Integer, ReferenceValueList)

    ''' <summary>
    ''' The dictionary is keyed by the actor's row key. The list for an actor is created on its
    ''' first reference.
    ''' </summary>
    Friend Sub AddRowToReferencingActor(ByVal reference As CellValues.ReferenceValue, ByVal rowId As Integer)
        Dim rows As ReferenceValueList
        If Not Me._ReferencingActors.TryGetValue(rowId, rows) Then
            rows = New ReferenceValueList
            Me._ReferencingActors.Add(rowId, rows)
        End If
        ' A reference already listed for the actor is not added twice.
        If Not rows.Contains(reference) Then
            rows.Add(reference)
        End If
    End Sub

    Friend Sub RemoveRowToReferencingActor(ByVal reference As CellValues.ReferenceValue, ByVal rowKey As Integer)
        Dim rows As ReferenceValueList
        ' An actor with no entry is left as it is. An entry whose list becomes empty stays in the
        ' dictionary.
        If Not Me._ReferencingActors.TryGetValue(rowKey, rows) Then
            rows = Nothing
            Return
        End If
        rows.Remove(reference, True)
    End Sub

    Friend Function Contains(ByVal item As Actor3D) As Boolean
        Me.EnsureUnMarkedForDispose()
        ' Only the key's presence is checked, not the list size. An actor whose references were
        ' all removed still returns True.
        Return Me._ReferencingActors.ContainsKey(item.RowKey)
    End Function

    Public Function GetRowsReferencingActor(ByVal key As Identification.ActorKey) As CellValues.ReferenceValueList
        Me.EnsureUnMarkedForDispose()
        ' An unknown actor gives a new empty list, never Nothing.
        If Me._ReferencingActors.ContainsKey(key.Value) Then
            Return Me._ReferencingActors(key.Value).Clone
        End If
        Return New CellValues.ReferenceValueList
    End Function

    Public Function GetRowsReferencingActors(ByVal keys As ActorKeyCollection) As CellValues.ReferenceValueList
        Me.EnsureUnMarkedForDispose()
        ' An empty key collection, or keys with no entries, give an empty list.
        Dim _result As New CellValues.ReferenceValueList
        Dim _rows As CellValues.ReferenceValueList
        For Each _key As ActorKey In keys
            If Me._ReferencingActors.TryGetValue(_key.Value, _rows) Then
                _result.Merge(_rows)
            End If
        Next
        Return _result
    End Function
#End Region

#Region "Appearance3D"

    Friend Function SetDefaultAppearance3D(ByVal item As Appearance3D) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Gets a value that indicates whether this model has a parent that provides an <see cref="Appearance3D"/>.
    ''' </summary>
    Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
        Get
            Me.EnsureUnMarkedForDispose()
            ' Always True, because the package is always reported as the parent.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Gets the parent that provides the <see cref="Appearance3D"/> of this model.
    ''' </summary>
    Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
        Get
            Me.EnsureUnMarkedForDispose()
            Return Me._Package
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether this model is overriding the <see cref="Appearance3DParent"/> with a new <see cref="Appearance3D"/> 
    ''' </summary>
    Public ReadOnly Property HasAppearance3DOverride As Boolean
        Get
            Me.EnsureUnMarkedForDispose()
            Return Me._Appearance3D IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Gets the <see cref="Appearance3D"/> that is overriding the <see cref="Appearance3DParent"/> for this model.
    ''' </summary>
    Public ReadOnly Property Appearance3DOverride As Appearance3D
        Get
            Me.EnsureUnMarkedForDispose()
            Return Me._Appearance3D
        End Get
    End Property
    ''' <summary>
    ''' Overrides the assigned <see cref="IWithAppearance3D.Appearance3DParent"/> for this object with a new <see cref="Appearance3D"/> by providing the key.
    ''' </summary>
    ''' <param name="key">The key of the replacement <see cref="Appearance3D"/></param>
    Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride
        Me.EnsureUnMarkedForDispose()
        ' The field is overwritten before the check. An unknown key therefore clears any earlier
        ' override before the exception is thrown.
        Me._Appearance3D = Me._Package.Documents.ReferenceGeometry3DAppearances(key)
        If Me._Appearance3D Is Nothing Then
            Throw New ArgumentException(String.Format("There is no Appearance3D defined with key '{0}'.", key), "key")
        End If
        ' SetDefaultAppearance3D always returns True, so this exception is never thrown.
        If Not Me.SetDefaultAppearance3D(Me._Appearance3D) Then
            Throw New ArgumentException("OverrideAppearance cannot be set.", "item")
        End If
    End Sub
    ''' <summary>
    ''' Removes the <see cref="Appearance3D"/> that is overriding the <see cref="IWithAppearance3D.Appearance3DParent"/> .
    ''' </summary>
    Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
        Me.EnsureUnMarkedForDispose()
        Me._Appearance3D = Nothing
    End Sub

    ''' <summary>
    ''' Gets the top-most color that is defined for this model.
    ''' </summary>
    ''' <param name="color">The color to be returned.</param>
    ''' <returns>Returns True if a color is defined.</returns>
    Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
        Me.EnsureUnMarkedForDispose()
        ' Lookup order is the override's own value first, then the package. An override without a
        ' colour falls through to the package, because Appearance3DParent is _Package.
        If Me._Appearance3D IsNot Nothing Then
            If Me._Appearance3D.Color IsNot Nothing Then
                color = Me._Appearance3D.Color.Value
                Return True
            End If
            Return Me.Appearance3DParent.TryGetAppearance3DColor(color)
        End If
        Return Me._Package.TryGetAppearance3DColor(color)
    End Function
    ''' <summary>
    ''' Gets the top-most transparency that is defined for this model.
    ''' </summary>
    ''' <param name="transparency">The transparency to be returned.</param>
    ''' <returns>Returns True if a transparency is defined.</returns>
    Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
        Me.EnsureUnMarkedForDispose()
        If Me._Appearance3D IsNot Nothing Then
            If Me._Appearance3D.Transparency IsNot Nothing Then
                transparency = Me._Appearance3D.Transparency
                Return True
            End If
            Return Me.Appearance3DParent.TryGetAppearance3DTransparency(transparency)
        End If
        Return Me._Package.TryGetAppearance3DTransparency(transparency)
    End Function

#End Region


#Region "boolean implementations"

    ''' <summary>
    ''' Hashing, equality and ordering all use only _KeyInt. Two Model instances with the same key
    ''' are equal and hash alike.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me._KeyInt.GetHashCode
    End Function
    ''' <summary>
    ''' Compares the key of this with the key of another object.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf (obj) Is Model Then
            Return Me._KeyInt.Equals(DirectCast(obj, Model)._KeyInt)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Compares the key of this with the key of another <see cref="Model"/>.
    ''' </summary>
    Public Function CompareTo(ByVal other As Model) As Integer Implements IComparable(Of Model).CompareTo
        ' A Nothing argument throws NullReferenceException here.
        Return Me._KeyInt.CompareTo(other._KeyInt)
    End Function

#End Region

#Region "IDisposable Support"

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._Disposed
        End Get
    End Property

    Private _Disposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A second call returns here, so Dispose can be called any number of times and raises
        ' Disposed only once.
        If Me.IsDisposed Then
            Return
        End If
        ' The package is told before any child collection is disposed. When the package is itself
        ' disposing, this notice and the one at the end are both skipped.
        If Me._Package IsNot Nothing AndAlso Not Me._Package.IsDisposing Then
            Me._Package.OnModelDisposing(Me.Key)
        End If
        If Me._ModelViews IsNot Nothing Then
            Me._ModelViews.Dispose()
            Me._ModelViews = Nothing
        End If
        If Me._Tables IsNot Nothing Then
            Me._Tables.Dispose()
            Me._Tables = Nothing
        End If
        If Me._RowGroupCategories IsNot Nothing Then
            Me._RowGroupCategories.Dispose()
            Me._RowGroupCategories = Nothing
        End If
        If Me._RowGroups IsNot Nothing Then
            Me._RowGroups.Dispose()
            Me._RowGroups = Nothing
        End If
        If Me._Package IsNot Nothing Then
            ' In a release build, Debug.Fail does nothing. The model is then left in LoadedModels
            ' and Models, and its geometry is not released.
            If Me._Package.IsDisposing Then
                Debug.Fail("The package of the model is disposing.")
            Else
                If Me._Package.LoadedModels IsNot Nothing AndAlso Not Me._Package.LoadedModels.IsReadOnly Then
                    Me._Package.LoadedModels.Remove(Me)
                End If

                Try

                    ' This must run before _IsMarkedForDispose is set further down, because
                    ' HasReferenceGeometry and ReferenceGeometry both call
                    ' EnsureUnMarkedForDispose.
                    If Me.HasReferenceGeometry Then
                        Me.ReferenceGeometry.ReferencingModels.Remove(Me)
                        ' Several models can share one geometry. It is removed from the package
                        ' only when this model was its last referencing model.
                        If Me.ReferenceGeometry.ReferencingModels.Count = 0 AndAlso Me._Package.ReferenceGeometry3Ds IsNot Nothing Then
                            If Not Me._Package.ReferenceGeometry3Ds.IsReadOnly Then
                                Me._Package.ReferenceGeometry3Ds.Remove(Me._ReferenceGeometryForcedKey)
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Any failure while releasing the geometry is swallowed, so the rest of the
                    ' model is still torn down. Debug.Fail only reports in debug builds.
                    Debug.Fail(ex.StackTrace)
                End Try

                Me._Package.Models.Remove(Me)
            End If
        End If
        If Me._ModelIdentityCollection IsNot Nothing Then
            Me._ModelIdentityCollection.Dispose()
            Me._ModelIdentityCollection = Nothing
        End If
        If Me._ModelClassificationCollection IsNot Nothing Then
            Me._ModelClassificationCollection.Dispose()
            Me._ModelClassificationCollection = Nothing
        End If
        Me._ReferenceGeometryForcedKey = -1
        Me._ReferencingActors = Nothing
        Me._Appearance3D = Nothing
        If Me._Helper IsNot Nothing Then
            Me._Helper.Dispose()
            Me._Helper = Nothing
        End If
        If Me._Package IsNot Nothing AndAlso Not Me._Package.IsDisposing Then
            Me._Package.OnModelDisposed(Me.Key)
            ' _Package is cleared only on this path. When the package is disposing, the field
            ' keeps its value.
            Me._Package = Nothing
        End If
        Me._IsMarkedForDispose = True
        Me._IsUpdating = False
        Me._PendingChangeEventArgs = Nothing
        Me._Disposed = True
        ' This is raised last, after all state has been cleared and IsDisposed already returns
        ' True.
        RaiseEvent Disposed(Me, New EventArgs)
    End Sub

#End Region

End Class
End Namespace
