Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
''' <summary>
''' This class provides a readonly container for TableCollection
''' </summary>
Public Class TableReadOnlyCollection
    Implements IEnumerable(Of Table)
    ''' <summary>
    ''' Unlike RowReadOnlyCollection, the seed is private, so not even the same assembly can reach
    ''' it through this class.
    ''' </summary>
    Private ReadOnly mSeed As TableCollection
    ''' <summary>
    ''' Create a read only list using an existing seed collection reference.
    ''' </summary>
    ''' <param name="seed">a Table collection to be used as seed.</param>
    Public Sub New(ByVal seed As TableCollection)
        mSeed = seed
    End Sub

    ''' <summary>
    ''' Get a table instance corresponding to the given key from the
    ''' collection.
    ''' </summary>
    ''' <param name="key">The key of the table instance in the collection.</param>
    ''' <returns>The table having the given key; Nothing reference is key is
    ''' out of range.</returns>
    Default Public ReadOnly Property Item(key As TableKey) As Table
        Get
            ' Looks up by the key's raw Value, so any TableKey carrying the same Value reaches the
            ' same table.
            Dim table As Table = Nothing
            mSeed.TryGetItem(key, table)
            Return table
        End Get
    End Property

    ''' <summary>
    ''' Get the number of tables in the collection.
    ''' </summary>
    ''' <returns>The number of tables within the containers. </returns>
    Public ReadOnly Property Count As Integer
        Get
            Return mSeed.Count
        End Get
    End Property

    Public ReadOnly Property First As Table
        Get
            ' Count is checked first so an empty collection returns Nothing instead of depending
            ' on the seed's First when empty.
            If mSeed.Count > 0 Then
                Return mSeed.First
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Determines whether or not a table with the passed key value exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="key">Table key to locate in the collection; must
    ''' be specified as zero-based.</param>
    ''' <returns>True when a table instance having the given key exists in the
    ''' collection; False otherwise.</returns>
    Public Function Contains(key As TableKey) As Boolean
        ' The whole TableKey is passed through, whereas Item uses only key.Value.
        Return mSeed.Contains(key)
    End Function

    ''' <summary>
    ''' Gets the table enumeration from the collection.
    ''' </summary>
    ''' <returns>A table enumeration based on the current collection.</returns>
    Public Function GetEnumerator() As _
       IEnumerator(Of Table) Implements _
       IEnumerable(Of Table).GetEnumerator
        Return mSeed.GetEnumerator()
    End Function
    ''' <summary>
    ''' Delegates to the generic enumerator so both walk the seed in the same order.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
End Namespace
