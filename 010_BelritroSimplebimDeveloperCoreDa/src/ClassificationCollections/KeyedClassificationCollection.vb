Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Global.ClassificationCollections

    ''' <summary>
    ''' The cube's classifications keyed by their key value, in the order they were added, under the member
    ''' names CubeClassificationCollection calls (count, item, add, contains, try-get, remove, clear).
    ''' Written from that caller, in the namespace it names.
    ''' </summary>
    Friend NotInheritable Class KeyedClassificationCollection
        Inherits KeyedCollection(Of Integer, ClassificationBase)

        Protected Overrides Function GetKeyForItem(item As ClassificationBase) As Integer
            Return item.GetKey
        End Function

        Friend Function GetCount() As Integer
            Return Me.Count
        End Function

        Friend Function GetItem(keyValue As Integer) As ClassificationBase
            Return Me(keyValue)
        End Function

        Friend Sub AddItem(item As ClassificationBase)
            Me.Add(item)
        End Sub

        Friend Function ContainsKey(keyValue As Integer) As Boolean
            Return Me.Contains(keyValue)
        End Function

        Friend Function TryGetItem(keyValue As Integer, ByRef item As ClassificationBase) As Boolean
            If Me.Contains(keyValue) Then item = Me(keyValue) : Return True
            item = Nothing
            Return False
        End Function

        Friend Sub RemoveKey(keyValue As Integer)
            Me.Remove(keyValue)
        End Sub

        Friend Sub RemoveAll()
            Me.Clear()
        End Sub

    End Class

End Namespace
