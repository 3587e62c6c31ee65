Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Global.ClassificationCollections

    ''' <summary>
    ''' The cube's classifications keyed by their key value, in the order they were added, under the member
    ''' names CubeClassificationCollection calls (count, item, add, contains, try-get, remove, clear).
    ''' Written from that caller, in the namespace it names.
    ''' </summary>
    Friend NotInheritable Class V86dOSeUYvHc4YHoIE2
        Inherits KeyedCollection(Of Integer, ClassificationBase)

        Protected Overrides Function GetKeyForItem(item As ClassificationBase) As Integer
            Return item.GetKey
        End Function

        Friend Function j9rfcs3qrA() As Integer
            Return Me.Count
        End Function

        Friend Function VMdfmr2eu1(keyValue As Integer) As ClassificationBase
            Return Me(keyValue)
        End Function

        Friend Sub fbYfMoHTXs(item As ClassificationBase)
            Me.Add(item)
        End Sub

        Friend Function SBaf4ygEuU(keyValue As Integer) As Boolean
            Return Me.Contains(keyValue)
        End Function

        Friend Function bRUfELGwWp(keyValue As Integer, ByRef item As ClassificationBase) As Boolean
            If Me.Contains(keyValue) Then item = Me(keyValue) : Return True
            item = Nothing
            Return False
        End Function

        Friend Sub jPAfNBI1oM(keyValue As Integer)
            Me.Remove(keyValue)
        End Sub

        Friend Sub fqFficjUjJ()
            Me.Clear()
        End Sub

    End Class

End Namespace
