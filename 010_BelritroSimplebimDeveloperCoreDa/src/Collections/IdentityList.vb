Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Collections

    ''' <summary>
    ''' The cube's identities keyed by their key value, in the order they were added (CubeIdentityCollection
    ''' adds, looks up, tests, removes and enumerates them). Written from that caller.
    ''' </summary>
    Friend NotInheritable Class IdentityList
        Inherits KeyedCollection(Of Integer, IdentityBase)

        Protected Overrides Function GetKeyForItem(item As IdentityBase) As Integer
            Return item.KeyValue
        End Function

        Friend Function TryGetValue(keyValue As Integer, ByRef identity As IdentityBase) As Boolean
            If Me.Dictionary IsNot Nothing Then Return Me.Dictionary.TryGetValue(keyValue, identity)
            For Each listItem As IdentityBase In Me.Items
                If listItem.KeyValue = keyValue Then identity = listItem : Return True
            Next
            identity = Nothing
            Return False
        End Function

    End Class

End Namespace
