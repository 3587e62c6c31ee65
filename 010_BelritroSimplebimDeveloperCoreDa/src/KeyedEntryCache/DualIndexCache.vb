Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Global.KeyedEntryCache


''' <summary>
''' Keeps both maps in step: an entry leaves both once its reference count reaches zero, and keys
''' are never reused because _lastKey only grows.
''' </summary>
Friend Class DualIndexCache

    '   -   DualIndexCache
    Friend Sub New()
        ' _lastKey is incremented before use, so keys start at 1 and 0 is never a key.
        _entriesByKey = New ChainedDictionary(Of Integer, CacheEntry)()
        ' Each name appears once here; a repeated name gets its existing key and one more
        ' reference instead of a new entry.
        _keysByName = New ChainedDictionary(Of String, Integer)()

    End Sub

    '   x   GetOrCreateKey
    Friend Function GetOrCreateKey(ByVal name As String) As Integer
        '   o
        Dim nodePos As Integer

        '   o
        Dim node As CacheEntry

        '   check for this node
        If Not Me._keysByName.TryGetValue(name, nodePos) Then
            '   o
            node = New CacheEntry(name)

            '   increment node pos
            Me._lastKey = Me._lastKey + 1

            '   set node position
            nodePos = Me._lastKey

            '   store representative node
            Me._entriesByKey.Add(Me._lastKey, node)

            '   add node
            Me._keysByName.Add(name, Me._lastKey)

        Else
            '   get representative node
            node = Me._entriesByKey(nodePos)

            '   increment reference count
            node.AddReference()

        End If

        '   o
        Return nodePos

    End Function

    '   x   RemoveByKey
    Friend Function RemoveByKey(ByVal nodePos As Integer) As Boolean
        '   o
        Dim node As CacheEntry

        '   check position
        If Not Me._entriesByKey.TryGetValue(nodePos, node) Then
            ' An unknown or already removed key changes neither map.
            Return False

        End If

        '   decrement
        node.RemoveReference()

        '   check reference count
        If node.GetReferenceCount() = 0 Then
            '   remove node
            Me._keysByName.Remove(node.GetName())

            '   remove node
            Me._entriesByKey.Remove(nodePos)

        End If

        '   o
        Return True

    End Function

    '   x   TryGetNameByKey
    Friend Function TryGetNameByKey(ByVal nodePos As Integer, ByRef name As String) As Boolean
        '   o
        Dim node As CacheEntry

        '   check position
        If Not Me._entriesByKey.TryGetValue(nodePos, node) Then
            ' On a miss, name keeps whatever value the caller passed in.
            Return False

        End If

        '   query name
        name = node.GetName()

        '   o
        Return True

    End Function

    '   x   TryGetKeyByName
    Friend Function TryGetKeyByName(ByVal name As String, ByRef nodePos As Integer) As Boolean
        '   try get node pos
        Return Me._keysByName.TryGetValue(name, nodePos)

    End Function

    '   o   _lastKey
    Private _lastKey As Integer

    '   o   _entriesByKey
    Private _entriesByKey As ChainedDictionary(Of Integer, CacheEntry)

    '   o   _keysByName
    Private _keysByName As ChainedDictionary(Of String, Integer)

End Class


End Namespace
