' Wraps a MetadataCollection and its MetadataItem entries in read-only views, so callers can list,
' look up and count keys and values with no setter. The wrapper keeps the seed collection itself,
' so every read goes to its current contents. Key lookup takes two routes: the default property
' scans Items itself, while Contains and TryGetValue use the seed collection's own indexer.
Namespace Identification

    Public Class MetadataReadonlyCollection
        Inherits Object
        Private Metadata As MetadataCollection

        Friend Sub New(ByVal seed As MetadataCollection)
            MyBase.New()
            Me.Metadata = seed

        End Sub

        ''' <summary>
        ''' Builds a new list of new wrappers on each get, so the returned collection does not
        ''' follow later additions to or removals from the seed.
        ''' </summary>
        Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of MetadataReadonlyItem)
            Get

                Dim list As New List(Of MetadataReadonlyItem)

                For Each item As Identification.MetadataItem In Me.Metadata.Items

                    Dim readonlyitem As New MetadataReadonlyItem(item)
                    list.Add(readonlyitem)

                Next

                Return list.AsReadOnly

            End Get
        End Property

        ''' <summary>
        ''' Returns a wrapper for the first item whose key matches, or Nothing when none does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Key As String) As MetadataReadonlyItem
            Get
                For Each _item As Identification.MetadataItem In Me.Metadata.Items
                    If _item.Key = Key Then
                        Dim readItem As New MetadataReadonlyItem(_item)
                        Return readItem
                    Else
                        Continue For
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                If Me.Metadata(key) Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public Function TryGetValue(key As String, ByRef value As String) As Boolean

            ' Only a Nothing argument is replaced by String.Empty. On a miss, a non-null value
            ' stays as passed: with value "x" and an absent key, the call returns False and value
            ' is still "x".
            If value Is Nothing Then

                value = String.Empty

            End If

            Dim item As MetadataItem = Metadata(key)

            If item IsNot Nothing Then

                value = item.Value
                Return True

            End If

            Return False

        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Metadata.Count
            End Get
        End Property

    End Class

    Public Class MetadataReadonlyItem
        ''' <summary>
        ''' Holds the item itself, so Key and Value read its current state on each call.
        ''' </summary>
        Private Data As MetadataItem

        Public Sub New(ByVal seed As MetadataItem)
            MyBase.New()

            Me.Data = seed

        End Sub

        Public ReadOnly Property Key As String
            Get
                Return Me.Data.Key
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return Me.Data.Value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.Data.ToString
        End Function

    End Class

End Namespace
