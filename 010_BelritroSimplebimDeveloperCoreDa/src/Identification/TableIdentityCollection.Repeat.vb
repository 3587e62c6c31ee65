Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

    ''' <summary> Represents a collection of identity objects of <see cref="Table"></see> data model items. </summary>
    ''' <remarks>
    ''' All identity objects in this group represent a <see cref="Table"></see> data model item.
    ''' </remarks>
    Public NotInheritable Class TableIdentityCollection
        Inherits ItemIdentityCollection

#Region "Fields (Private)"

        ''' <summary>
        ''' This table resolves the integer returned by GetUsedInColumnKey into a column.
        ''' </summary>
        Private Table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table

        ''' <summary>
        ''' The map is keyed by the identity object's hash code. Its value is the colKeyValue
        ''' passed to Add, and that value is what GetUsedInColumnKey returns.
        ''' </summary>
        Private IdMap As Dictionary(Of Integer, Integer)

#End Region

#Region "Methods (Friend)"

        ''' <summary> Add a new identity object to this identity collection. </summary>
        ''' <param name="item">         The identity object. </param>
        ''' <param name="itemKeyValue"> The primary key value of the identity object (the table object). </param>
        ''' <param name="colKeyValue">  The primary key value of the column. </param>
        ''' <returns>   True, if succeed, else false. </returns>
        ''' <remarks></remarks>
        Friend Overloads Function Add(ByVal item As IdentityBase, ByVal itemKeyValue As Integer, ByVal colKeyValue As Integer) As Boolean
            ' This check comes first because Dispose sets IdMap to Nothing.
            CheckDisposed()
            ' An identity whose hash code is already mapped is rejected, and Model.Identities is
            ' left unchanged. Two identities with equal hash codes count as the same entry.
            If IdMap.ContainsKey(item.GetHashCode) Then
                Return False
            Else
                IdMap.Add(item.GetHashCode, colKeyValue)
                ' colKeyValue is stored in IdMap and also passed to Model.Identities.
                Model.Identities.Add(item, colKeyValue)
            End If
            Return True
        End Function

        ''' <summary> Removes an item identity from this identity collection. </summary>
        ''' <param name="itemKeyValue"> The primary key value of the identity object (the table object). </param>
        ''' <param name="colKeyValue">  The primary key value of the column. </param>
        ''' <returns>   True, if succeed, else false. </returns>
        ''' <remarks></remarks>
        Friend Overloads Function Remove(ByVal itemKeyValue As Integer, ByVal colKeyValue As Integer) As Boolean
            CheckDisposed()
            ' The model is updated only when IdMap held an entry under the key itemKeyValue.
            ' Otherwise nothing changes and False is returned.
            If IdMap.Remove(itemKeyValue) = False Then Return False
            Return Model.Identities.Remove(itemKeyValue, colKeyValue)
        End Function

#End Region

#Region "Properties (Public)"

        ''' <summary> All column identities used for this collection of table identities. </summary>
        Public ReadOnly Property ColumnIdentities() As ReadonlyIdentityCollection
            Get
                Dim item As IdentityBase
                Dim identities As CubeIdentityCollection
                Dim kvp As KeyValuePair(Of Integer, Integer)
                Dim list As List(Of IdentityBase)
                Dim enumerator As Dictionary(Of Integer, Integer).Enumerator

                CheckDisposed()
                ' Cube.Identities is cast for its integer indexer. If it is another type,
                ' DirectCast throws an InvalidCastException.
                identities = DirectCast(Cube.Identities, CubeIdentityCollection)
                list = New List(Of IdentityBase)

                ' Only the map keys, which are identity hash codes, are used, and the stored
                ' values are ignored. The enumerator is disposed in Finally, as For Each would do.
                enumerator = IdMap.GetEnumerator
                Try
                    Do Until Not enumerator.MoveNext
                        kvp = enumerator.Current
                        item = identities(kvp.Key)
                        list.Add(item)
                    Loop
                Finally
                    enumerator.Dispose()
                End Try

                ' The list is built on each call, so the result is a snapshot that later Add or
                ' Remove calls do not change. An empty map yields an empty collection.
                Return New ReadonlyIdentityCollection(list)
            End Get
        End Property

#End Region

#Region "Methods - Public"

        ''' <summary> Gets the identity of the column the identity is used in. </summary>
        ''' <param name="key">  The full name of the item to search for. </param>
        ''' <returns>   The column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Public Overloads Function GetUsedInColumn(ByVal key As String) As ColumnBase
            Dim ident As IdentityBase

            CheckDisposed()
            ident = Nothing
            ' An unknown full name returns Nothing without consulting IdMap.
            If Cube.Identities.TryGetValue(key, ident) Then
                Return GetUsedInColumn(ident.GetHashCode)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary> Gets the identity of the column the identity is used in. </summary>
        ''' <param name="item"> The identity object of the item to search for. </param>
        ''' <returns>   The context column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Public Overloads Function GetUsedInColumn(ByVal item As IdentityBase) As ColumnBase
            CheckDisposed()
            Return GetUsedInColumn(item.GetHashCode)
        End Function

        ''' <summary> Gets the identity of the column the identity is used in. </summary>
        ''' <param name="key">  The identity key of the item to search for. </param>
        ''' <returns>   The context column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Public Overloads Function GetUsedInColumn(ByVal key As IdentityKey) As ColumnBase
            ' key.Value is used directly as the hash code looked up in IdMap.
            Return GetUsedInColumn(key.Value)
        End Function

        ''' <summary> Gets the identity of the column the identity is used in. </summary>
        ''' <param name="key">  The hashcode value of the identity object of the item to search for. </param>
        ''' <returns>   The context column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Friend Overloads Function GetUsedInColumn(ByVal key As Integer) As ColumnBase
            Dim colkey As Integer

            CheckDisposed()
            colkey = GetUsedInColumnKey(key)
            ' For an Integer, Nothing is 0, so this tests for the 0 that GetUsedInColumnKey
            ' returns when the hash code is not mapped.
            If colkey = Nothing Then Return Nothing
            Return Table.Columns.Item(colkey)
        End Function

        ''' <summary> Gets the identity key of the column the identity is used in. </summary>
        ''' <param name="key">  The full name of the item to search for. </param>
        ''' <returns>   The identity key of the context column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Public Function GetUsedInColumnKey(ByVal key As String) As ColumnKey
            Dim ident As IdentityBase

            ident = Nothing
            CheckDisposed()
            If Cube.Identities.TryGetValue(key, ident) Then
                ' An identity found by name but absent from IdMap still yields a ColumnKey, built
                ' from 0.
                Return New ColumnKey(GetUsedInColumnKey(ident.GetHashCode()))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary> Gets the identity key of the column the identity is used in. </summary>
        ''' <param name="item"> The identity object of the item to search for. </param>
        ''' <returns>   The identity key of the context column object for the given item, if exists, else NOTHING. </returns>
        Public Function GetUsedInColumnKey(ByVal item As IdentityBase) As ColumnKey
            CheckDisposed()
            ' Unlike the name overload, this always returns a ColumnKey. An unmapped identity
            ' gives one built from 0.
            Return New ColumnKey(GetUsedInColumnKey(item.GetHashCode))
        End Function

        ''' <summary> Gets the identity key of the column the identity is used in. </summary>
        ''' <param name="key">  The identity key of the item to search for. </param>
        ''' <returns>   The identity key of the context column object for the given item, if exists, else NOTHING. </returns>
        ''' <remarks></remarks>
        Public Function GetUsedInColumnKey(ByVal key As IdentityKey) As ColumnKey
            Return New ColumnKey(GetUsedInColumnKey(key.Value))
        End Function

        ''' <summary> Gets the identity key of the column the identity is used in. </summary>
        ''' <param name="key">  The hashcode value of the identity object of the item to search for. </param>
        ''' <returns>   The key value of the context column object for the given item, if exists, else zero. </returns>
        ''' <remarks></remarks>
        Friend Function GetUsedInColumnKey(ByVal key As Integer) As Integer
            Dim out As Integer
            CheckDisposed()
            ' 0 means not found, so a stored value of 0 cannot be told apart from a missing entry.
            If IdMap.TryGetValue(key, out) Then
                Return out
            Else
                Return 0
            End If
        End Function

#End Region

#Region "Methods (Friend) - Life Cycle"

        ''' <summary> Shuts down this object and sets it to nothing. </summary>
        ''' <remarks>
        ''' This method is only called by parent objects. Manually disposing of this object
        ''' before the parent container removed it may cause inconsistence.
        ''' </remarks>
        Friend Sub Dispose()
            ' Repeated calls do nothing.
            If IsDisposed Then Exit Sub

            '' Attention: The order is equally important:
            ''            1. Parent dependencies
            ''            --> Do or do not release parent dependencies here.

            ''            2. Child dependencies
            ''            --> Do or do not release child dependencies here.

            ''            3. Object state members
            ''            --> Do release object state members here.
            Table = Nothing
            ' State is cleared before MyBase.Dispose, which marks the object disposed as the last
            ' step.
            IdMap = Nothing

            ''            4. Parent container member
            ''            --> Do not release the parent container here.

            ''            5. Set Is Disposed = True by calling the sub of the lifecycle methode
            MyBase.Dispose()

        End Sub

        ''' <summary> Restores this object from being disposed. </summary>
        ''' <remarks>
        ''' This method is only called internally. Manually restoring of disposed objects may cause inconsistence.
        ''' </remarks>
        Friend Sub Restore()
            '' Attention: The order is equally important:
            ''        1. Reset the object state members
            Table = Nothing
            IdMap = Nothing

            ''        2. Restore the base object
            MyBase.Restore()

        End Sub
#End Region

    End Class

End Namespace
