' Keeps a named list of Entity values that can be compared by value and used as a hash key.
' AddItem marks the cached hash stale; SetValuesHashCode then sorts the list in place and XORs the
' item hashes. Equals checks the name, the count, that cached hash, and finally the items
' pairwise. GetHashCode returns only what the last UpdateHash stored, so UpdateHash must run after
' the final add.
Imports System.Collections.ObjectModel
Imports Entities

Namespace NameValueCollections

    <System.Diagnostics.DebuggerDisplay("Name = {Name}, Count = {ValueCount}")>
    Friend Class NameValueCollection

        Friend ReadOnly Property Name As String
        Friend Function GetItems() As ReadOnlyCollection(Of Entity)
            Return _values.AsReadOnly
        End Function
        Private ReadOnly _values As List(Of Entity)
        Friend Function GetCount() As Integer
            Return _values.Count
        End Function
        Friend Sub AddItem(ByVal val As Entity)
            _values.Add(val)
            ' Forces the next SetValuesHashCode to re-sort and rehash, since the list changed.
            _equalsIsSet = False
        End Sub
        Friend Function HasItems() As Boolean
            Return GetCount() > 0
        End Function

#Region "Equals and GetHashCode Implementation"

        Private _requiredHashCode As Integer
        Private _equalsIsSet As Boolean
        Private _valuesHashCode As Integer
        Public Overrides Function GetHashCode() As Integer
            Return _requiredHashCode
        End Function
        Public Sub UpdateHash()
            SetValuesHashCode()
            ' GetHashCode keeps returning this snapshot even if items are added later.
            _requiredHashCode = _valuesHashCode
        End Sub

        ''' <summary>
        ''' Sets the hashcode for all values in the _values list.
        ''' </summary>
        Private Sub SetValuesHashCode()
            If Not _equalsIsSet Then
                _valuesHashCode = 0
                ' Sort all values in _values in mutual relationship
                _values.Sort()
                ' Generate the HashCode for all values
                For Each val As Entity In _values
                    ' XOR ignores order: hashes 5 and 3 give 6 either way. Two equal hashes cancel
                    ' to 0.
                    _valuesHashCode = _valuesHashCode Xor val.GetHashCode
                Next
                _equalsIsSet = True
            End If
        End Sub
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            If o Is Nothing Then
                Return False
            ElseIf Not TypeOf o Is NameValueCollection Then
                Return False
            End If
            Dim other As NameValueCollection = DirectCast(o, NameValueCollection)
            If Not Me.Name = other.Name Then
                Return False
            ElseIf Me.GetCount() <> other.GetCount() Then
                Return False
            End If
            Me.SetValuesHashCode()
            other.SetValuesHashCode()
            ' Unequal hashes rule out equality cheaply. Equal hashes still need the item loop.
            If Me._valuesHashCode <> other._valuesHashCode Then
                Return False
            End If
            For i As Integer = 0 To Me.GetCount() - 1
                Dim val As Entity = Me._values(i)
                ' Both lists were sorted just above, so index i pairs corresponding items.
                Dim otherval As Entity = other.GetItems()(i)
                If Not val.Equals(CObj(otherval)) Then Return False
            Next
            Return True
        End Function

#End Region

    End Class


End Namespace
