' Keeps identities in a list ordered by ascending key and finds them by key. Add only appends, and
' it rejects any identity whose KeyValue is not above the last one added, so the list never needs
' sorting. Every lookup (Item, exists, GetEntry, Remove) goes through indexOfGroup, which uses an
' offset when the keys form a gap-free run and a binary search otherwise.
Namespace Identification

    Friend Class IdentityGrouping
        Implements IEnumerable(Of IdentityBase)

        Private _identities As List(Of IdentityBase)
        ''' <summary>
        ''' Highest KeyValue added so far. Starting at -1 means the first key must be zero or more.
        ''' Clear and Remove leave it unchanged, so later adds still need larger keys.
        ''' </summary>
        Private index As Integer = -1

        Friend Sub New()
            _identities = New List(Of IdentityBase)
        End Sub

        Friend Sub New(capacity As Integer)
            MyBase.New()

            _identities = New List(Of IdentityBase)(capacity)
        End Sub

        ''' <summary>
        ''' Reduziert die Kapazität der internen Liste auf die tatsächliche 
        ''' Anzahl an Einträge. 
        ''' </summary>
        Friend Sub reduce()
            _identities.TrimExcess()
        End Sub

        Friend Sub Add(identity As IdentityBase)
            Dim groupKey As Integer

            groupKey = identity.KeyValue

            ' Equal keys are rejected too, which keeps keys unique as well as ordered.
            If groupKey <= index Then
                Throw New ArgumentException("TODO")
            End If

            _identities.Add(identity)
            index = groupKey
        End Sub

        ''' <summary>
        ''' Anzahl an Gruppen. 
        ''' </summary>
        ''' <returns></returns>
        Friend ReadOnly Property Count As Integer
            Get
                Return _identities.Count
            End Get
        End Property

        Friend Function collection() As System.Collections.ObjectModel.ReadOnlyCollection(Of IdentityBase)
            Return _identities.AsReadOnly
        End Function

        ''' <summary>
        ''' The argument is a group key, not a list position; it is resolved through indexOfGroup.
        ''' </summary>
        Default Friend ReadOnly Property Item(index As Integer) As IdentityBase
            Get
                Return getItem(index)
            End Get
        End Property

        ''' <summary>
        ''' Überprüft, ob eine Gruppe existiert. 
        ''' </summary>
        Friend ReadOnly Property exists(index As Integer) As Boolean
            Get
                Return Not (Me(index) Is Nothing)
            End Get
        End Property

        Friend Function Remove(groupKey As Integer) As Boolean
            Dim indexOf As Integer

            indexOf = indexOfGroup(groupKey)

            If indexOf = -1 Then
                Return False
            Else
                _identities.RemoveAt(indexOf)

                Return True
            End If
        End Function

        Friend Sub Clear()
            _identities.Clear()
        End Sub

        ''' <summary>
        ''' Returns False and leaves entry untouched when the key is absent.
        ''' </summary>
        Friend Function GetEntry(ByVal key As Integer,
                                 ByRef entry As IdentityBase) As Boolean
            Dim value As IdentityBase

            value = getItem(key)

            If value Is Nothing Then
                Return False
            End If

            entry = value

            Return True
        End Function

        Private Function getItem(key As Integer) As IdentityBase
            Dim groupIndex As Integer

            groupIndex = indexOfGroup(key)

            If groupIndex = -1 Then
                Return Nothing
            End If

            Return _identities(groupIndex)
        End Function

        Private Function indexOfGroup(groupKey As Integer) As Integer
            Dim first As Integer
            Dim last As Integer
            Dim middle As Integer
            Dim firstKey As Integer
            Dim lastKey As Integer

            Dim current As IdentityBase
            Dim key As Integer

            If _identities.Count = 0 Then Return -1

            firstKey = _identities(0).Key.Value
            lastKey = _identities(_identities.Count - 1).Key.Value

            ' When the count equals the span of keys, there are no gaps, so a key's position is
            ' its offset from the first key. For keys 5,6,7 the span is 7-5+1=3, so key 6 is at
            ' 6-5=1. After removing 6, the span 3 no longer equals count 2, so the binary search
            ' runs.
            If lastKey - firstKey + 1 = _identities.Count Then
                If groupKey < firstKey OrElse groupKey > lastKey Then Return -1

                Return groupKey - firstKey
            End If

            first = 0
            last = _identities.Count - 1

            Do While first <= last

                ' The midpoint rounds down; for first=0 and last=3 it gives 1.
                middle = CInt(System.Math.Floor((last + first) / 2.0))

                current = _identities(middle)

                key = current.Key.Value

                If groupKey = key Then
                    Return middle
                End If

                ' A smaller key means the match can only lie left of middle.
                If groupKey < key Then
                    last = middle - 1
                Else
                    first = middle + 1
                End If

            Loop

            Return -1
        End Function

        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator
            Return _identities.GetEnumerator
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
