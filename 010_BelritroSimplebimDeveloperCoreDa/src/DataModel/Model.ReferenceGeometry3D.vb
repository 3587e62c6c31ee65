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

    Private _IsMarkedForDispose As Boolean
    Private _IsUpdating As Boolean

#End Region

#Region "Public Properties"


#End Region


#Region "Reference Geometry"

    ''' <summary>
    ''' Adds a reference geometry of type <see cref="ReferenceGeometry3D"/> to the model.
    ''' </summary>
    ''' <param name="lengthUnit">The length unit of the reference geometry.</param>
    ''' <param name="verticesHaveNormals">Indicates whether the vertices of the <see cref="ReferenceGeometry3D"/> that will be added have normal vectors or not.</param>
    ''' <returns></returns>
    Public Function AddNewReferenceGeometry3D(ByVal lengthUnit As LengthUnit, ByVal verticesHaveNormals As Boolean) As ReferenceGeometry3D
        Me.ThrowIfDisposed()
        ' AddNew is cast to ReferenceGeometry3D. A result of any other type throws
        ' InvalidCastException.
        Dim _referenceGeometry As ReferenceGeometry3D = DirectCast(Me._cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry3D, lengthUnit, verticesHaveNormals), ReferenceGeometry3D)
        ' The key is kept so HasReferenceGeometry and ReferenceGeometry can resolve the geometry
        ' later. Each call replaces the previous key.
        Me._referenceGeometry3DIndex = _referenceGeometry.Key.Value
        Return _referenceGeometry
    End Function

    ''' <summary>
    ''' Gets a value that indicates whether the model has a reference geometry.
    ''' </summary>
    Public ReadOnly Property HasReferenceGeometry As Boolean
        Get
            Me.ThrowIfDisposed()
            Return Me.ReferenceGeometryKey.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Gets the key of the reference geometry.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryKey As ReferenceGeometryKey
        Get
            Me.ThrowIfDisposed()
            Return New ReferenceGeometryKey(Me._referenceGeometry3DIndex)
        End Get
    End Property

    ''' <summary>
    ''' Gets the reference geometry of type <see cref="ReferenceGeometry3D"/>.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometry As ReferenceGeometry3D
        Get
            Me.ThrowIfDisposed()
            ' With no geometry this returns Nothing without touching the package collection.
            If Not Me.HasReferenceGeometry Then Return Nothing
            Return DirectCast(Me._cube.ReferenceGeometries.Item(Me._referenceGeometry3DIndex), ReferenceGeometry3D)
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
        Me.ThrowIfDisposed()
        ' Only the key's presence is checked, not the list size. An actor whose references were
        ' all removed still returns True.
        Return Me._ReferencingActors.ContainsKey(item.KeyValue)
    End Function

    Public Function GetRowsReferencingActor(ByVal key As Identification.ActorKey) As CellValues.ReferenceValueList
        Me.ThrowIfDisposed()
        ' An unknown actor gives a new empty list, never Nothing.
        If Me._ReferencingActors.ContainsKey(key.Value) Then
            Return Me._ReferencingActors(key.Value).Clone
        End If
        Return New CellValues.ReferenceValueList
    End Function

    Public Function GetRowsReferencingActors(ByVal keys As ActorKeyCollection) As CellValues.ReferenceValueList
        Me.ThrowIfDisposed()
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
    ''' Gets the top-most color that is defined for this model.
    ''' </summary>
    ''' <param name="color">The color to be returned.</param>
    ''' <returns>Returns True if a color is defined.</returns>
    Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
        Me.ThrowIfDisposed()
        ' Lookup order is the override's own value first, then the package. An override without a
        ' colour falls through to the package, because Appearance3DParent is _cube.
        If Me._appearance3DOverride IsNot Nothing Then
            If Me._appearance3DOverride.DefinesColor Then
                color = Me._appearance3DOverride.Color
                Return True
            End If
            Return Me.Appearance3DParent.TryGetAppearance3DColor(color)
        End If
        Return Me._cube.TryGetAppearance3DColor(color)
    End Function
    ''' <summary>
    ''' Gets the top-most transparency that is defined for this model.
    ''' </summary>
    ''' <param name="transparency">The transparency to be returned.</param>
    ''' <returns>Returns True if a transparency is defined.</returns>
    Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
        Me.ThrowIfDisposed()
        If Me._appearance3DOverride IsNot Nothing Then
            If Me._appearance3DOverride.DefinesTransparency Then
                transparency = Me._appearance3DOverride.Transparency
                Return True
            End If
            Return Me.Appearance3DParent.TryGetAppearance3DTransparency(transparency)
        End If
        Return Me._cube.TryGetAppearance3DTransparency(transparency)
    End Function

#End Region


#Region "boolean implementations"


#End Region

#Region "IDisposable Support"




#End Region

End Class
End Namespace
