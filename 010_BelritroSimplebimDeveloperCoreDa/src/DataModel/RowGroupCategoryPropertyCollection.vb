' Keeps the row group property definitions of one category, keyed by identity key, so that each
' key maps to at most one definition. The public Add overloads act as get-or-create: they return
' any definition already stored under the key and otherwise build one from the given type or unit
' and aggregation. The Friend Add inserts a prepared definition directly. Lookup, membership,
' count, First and enumeration all read the same dictionary, and DisposeAll drops it together with
' the parent link.
Namespace DataModel
    Public Class RowGroupCategoryPropertyCollection
        Implements System.Collections.Generic.IEnumerable(Of RowGroupPropertyDefinition)

        ''' <summary>
        ''' Owning category, set once in the constructor and cleared by DisposeAll.
        ''' </summary>
        Private mParent As RowGroupCategory

        ''' <summary>
        ''' Keyed by the identity's Key, so two identity objects with equal keys share one entry.
        ''' </summary>
        Private mProperties As Dictionary(Of Identification.IdentityKey, RowGroupPropertyDefinition)

        Private mDisposed As Boolean

        Friend Sub New(ByVal parent As RowGroupCategory)

            mParent = parent
            mProperties = New Dictionary(Of Identification.IdentityKey, RowGroupPropertyDefinition)

        End Sub

#Region "Item access"

        Public Function Add(ByVal identity As Identification.IdentityBase, ByVal dataType As Columns.ColumnType, ByVal aggregrationType As AggregationType) As RowGroupPropertyDefinition

            Dim result As RowGroupPropertyDefinition

            ' An existing entry wins: a second Add for the same key with a different data type or
            ' aggregation returns the first definition unchanged rather than replacing it.
            If Not mProperties.TryGetValue(identity.Key, result) Then
                result = New RowGroupPropertyDefinition(identity, dataType, aggregrationType)
                mProperties.Add(identity.Key, result)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Same get-or-create rule as the data type overload, with a unit type as the value source.
        ''' </summary>
        Public Function Add(ByVal identity As Identification.IdentityBase, ByVal unitType As Units.UnitType, ByVal aggregrationType As AggregationType) As RowGroupPropertyDefinition

            Dim result As RowGroupPropertyDefinition

            If Not mProperties.TryGetValue(identity.Key, result) Then
                result = New RowGroupPropertyDefinition(identity, unitType, aggregrationType)
                mProperties.Add(identity.Key, result)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Same get-or-create rule, with an explicit unit definition as the value source.
        ''' </summary>
        Public Function Add(ByVal identity As Identification.IdentityBase, ByVal unitOverride As Units.UnitDefinitionBase, ByVal aggregrationType As AggregationType) As RowGroupPropertyDefinition

            Dim result As RowGroupPropertyDefinition

            If Not mProperties.TryGetValue(identity.Key, result) Then
                result = New RowGroupPropertyDefinition(identity, unitOverride, aggregrationType)
                mProperties.Add(identity.Key, result)
            End If

            Return result

        End Function

        Friend Sub Add(ByVal definition As RowGroupPropertyDefinition)

            ' Unlike the public overloads, this goes straight to Dictionary.Add, which throws
            ' ArgumentException if the key is already present.
            mProperties.Add(definition.Identity.Key, definition)

        End Sub

        Public Function Remove(ByVal identity As Identification.IdentityBase) As Boolean

            ' An absent key yields False rather than an exception.
            If mProperties.Remove(identity.Key) Then
                Return True
            Else
                Return False
            End If

        End Function

        Default Public ReadOnly Property Item(ByVal identity As Identification.IdentityBase) As RowGroupPropertyDefinition
            Get
                Return Me.Item(identity.Key)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As Identification.IdentityKey) As RowGroupPropertyDefinition
            Get
                ' Dictionary.Item throws KeyNotFoundException for an unknown key; check Contains
                ' first when the key may be missing.
                Return mProperties.Item(key)
            End Get
        End Property


        Public ReadOnly Property Contains(ByVal item As Identification.IdentityKey) As Boolean
            Get
                Return mProperties.ContainsKey(item)
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of property definitions in the collection.
        ''' </summary>
        ''' <returns>Property definition count.</returns>
        Public ReadOnly Property Count() As Integer
            Get
                Return mProperties.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the first item in the collection or nothing if the collection is empty.
        ''' </summary>
        ''' <returns>A property definition or nothing.</returns>
        Public ReadOnly Property First() As RowGroupPropertyDefinition
            Get

                Dim item As KeyValuePair(Of Identification.IdentityKey, RowGroupPropertyDefinition)
                ' The Integer count is converted to Boolean, so any non-zero count is True: with 0
                ' entries Nothing is returned, with 3 the value of the first pair in dictionary
                ' order.
                If mProperties.Count Then
                    item = mProperties.First
                Else
                    Return Nothing
                End If

                Return item.Value
            End Get
        End Property

#End Region

#Region "Enumerator"

        ''' <summary>
        ''' Returns an enumerator for the collection.
        ''' </summary>
        ''' <remarks>Collection should not be modified while enumerated, as changes to property definitions of model columns will change the order of the collection.</remarks>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowGroupPropertyDefinition) Implements System.Collections.Generic.IEnumerable(Of RowGroupPropertyDefinition).GetEnumerator
            ' Enumerates the live value collection; adding or removing entries during enumeration
            ' makes the next MoveNext throw InvalidOperationException.
            Return mProperties.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Returns an enumerator for the collection.
        ''' </summary>
        ''' <remarks>Collection should not be modified while enumerated, as changes to property definitions of model columns will change the order of the collection.</remarks>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The non-generic enumerator delegates to the generic one, so both yield the same
            ' sequence.
            Return GetEnumerator()
        End Function
#End Region

#Region "Dispose"

        Friend Sub DisposeAll()

            ' The guard makes repeated DisposeAll calls no-ops.
            If Not IsDisposed Then

                mProperties = Nothing

                mParent = Nothing

                mDisposed = True

            End If

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return mDisposed
            End Get
        End Property

        Private Sub CheckDisposed()
            ' Raises ObjectDisposedException named after the runtime type once DisposeAll has set
            ' the flag.
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class
End Namespace
