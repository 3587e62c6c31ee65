' Stores the 2D geometry items of one ReferenceGeometry2D by integer key value and keeps each one
' alive with a reference count held in its CacheFlag. Add keys an item and increments its count.
' AddReference raises the count, and RemoveReference lowers it. When the count hits zero,
' RemoveReference releases and drops the item. Release tears down every item and the dictionary,
' so no member may be used afterwards.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
Friend Class Geometry2DItemCollection
    Implements IEnumerable(Of Geometry2DItemBase)

    Private m_Owner As ReferenceGeometry2D
    ''' <summary>
    ''' Maps each key value to its item; Release sets it to Nothing.
    ''' </summary>
    Private m_Items As Dictionary(Of Integer, Geometry2DItemBase)

#Region "Constructors"
    Friend Sub New(ByVal owner As ReferenceGeometry2D)
        m_Owner = owner
        m_Items = New Dictionary(Of Integer, Geometry2DItemBase)()
    End Sub
#End Region

#Region "Properties"
    Friend ReadOnly Property Owner As ReferenceGeometry2D
        Get
            Return m_Owner
        End Get
    End Property

    Friend ReadOnly Property Count As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    Friend Default ReadOnly Property Item(ByVal key As Geometry2DItemKey) As Geometry2DItemBase
        Get
            Return Item(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' An absent key value throws ArgumentOutOfRangeException instead of returning Nothing.
    ''' </summary>
    Friend Default ReadOnly Property Item(ByVal keyValue As Integer) As Geometry2DItemBase
        Get
            Dim geometryItem As Geometry2DItemBase = Nothing
            If Not m_Items.TryGetValue(keyValue, geometryItem) Then
                Throw New ArgumentOutOfRangeException("")
            End If
            Return geometryItem
        End Get
    End Property
#End Region

#Region "Methods"
    Friend Function Contains(ByVal key As Geometry2DItemKey) As Boolean
        Return m_Items.ContainsKey(key.Value)
    End Function

    Friend Function Add(ByVal geometryItem As Geometry2DItemBase, ByVal keySeed As Integer) As Geometry2DItemKey
        ' The key comes from the caller's seed. A seed that maps to a stored value makes
        ' Dictionary.Add below throw, after this item has already been keyed and counted.
        geometryItem.SetKey(ItemKeyHelper.ToKeyValue(keySeed))
        geometryItem.IncrementCacheFlag()
        m_Items.Add(geometryItem.KeyValue, geometryItem)
        Return geometryItem.Key
    End Function

    Friend Sub AddReference(ByVal key As Geometry2DItemKey)
        Dim geometryItem As Geometry2DItemBase = Nothing
        If m_Items.TryGetValue(key.Value, geometryItem) Then
            geometryItem.IncrementCacheFlag()
        Else
            Throw New ArgumentOutOfRangeException("")
        End If
    End Sub

    Friend Sub RemoveReference(ByVal key As Geometry2DItemKey)
        Dim geometryItem As Geometry2DItemBase = Nothing
        If Not m_Items.TryGetValue(key.Value, geometryItem) Then
            Throw New ArgumentOutOfRangeException("")
        End If
        geometryItem.DecrementCacheFlag()
        ' Each call undoes one Add or AddReference increment, so an item added and then referenced
        ' once survives the first call and goes on the second, if its flag started at zero.
        If geometryItem.CacheFlag = 0 Then
            geometryItem.Release()
            m_Items.Remove(key.Value)
        End If
    End Sub

    Friend Sub Release()
        For Each pair As KeyValuePair(Of Integer, Geometry2DItemBase) In m_Items
            pair.Value.Release()
        Next
        m_Items = Nothing
        m_Owner = Nothing
    End Sub
#End Region

#Region "IEnumerable implementation"
    Public Function GetEnumerator() As IEnumerator(Of Geometry2DItemBase) Implements IEnumerable(Of Geometry2DItemBase).GetEnumerator
        ' Enumerates the live dictionary values, so a RemoveReference that drops an item during
        ' enumeration invalidates the enumerator.
        Return m_Items.Values.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
#End Region

End Class
End Namespace
