Namespace Global.KeyedEntryCache
    ''' <summary>
    ''' One named entry of DualIndexCache and the number of holders of its key, written from the
    ''' cache's calls (it was defined nowhere). A new entry has one holder.
    ''' </summary>
    Friend NotInheritable Class CacheEntry

        Private ReadOnly _name As String
        Private _referenceCount As Integer

        Friend Sub New(ByVal name As String)
            _name = name
            _referenceCount = 1
        End Sub

        Friend Function GetName() As String
            Return _name
        End Function

        Friend Function GetReferenceCount() As Integer
            Return _referenceCount
        End Function

        Friend Sub AddReference()
            _referenceCount += 1
        End Sub

        Friend Sub RemoveReference()
            _referenceCount -= 1
        End Sub

    End Class
End Namespace
