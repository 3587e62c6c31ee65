Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query
''' <summary>
''' Represents a collection of tables.
''' </summary>
Public NotInheritable Class TableCollection : Inherits ChainedKeyedCollection(Of TableKey, Table)
    ''' <summary>
    ''' When implemented in a derived class, extracts the key from the specified element.
    ''' </summary>
    ''' <param name="item">The element from which to extract the key.</param>
    ''' <returns></returns>
    Protected Overrides Function GetKeyForItem(ByVal item As Table) As TableKey
        Return item.Key
    End Function

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TableCollection"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TableCollection"/> class with the
    ''' specified seed element.
    ''' </summary>
    ''' <param name="seed"></param>
    Public Sub New(ByVal seed As Table)
        MyBase.New()
        Me.Add(seed)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TableCollection"/> class based on
    ''' the tables indicated by the specified <see cref="RowCollection"/>. Only one instance
    ''' of each table will be added.
    ''' </summary>
    ''' <param name="seed"></param>
    Public Sub New(ByVal seed As RowCollection)
        MyBase.New
        If Not seed Is Nothing Then
            For Each c_row In seed
                ' The Contains check keeps only the first row of each table, so tables keep the
                ' order in which they first appear. A Nothing seed gives an empty collection.
                If Not Me.Contains(c_row.Table.Key) Then Me.Add(CType(c_row.Table, Table))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges another collection with this collection. Tables existing in both collections
    ''' will only be added once.
    ''' </summary>
    ''' <param name="other"></param>
    Public Sub Merge(other As TableCollection)
        ' Tables already present are kept and their duplicates from other are skipped. other must
        ' not be Nothing, or For Each throws.
        For Each c_tbl In other
            If Not Me.Contains(c_tbl.Key) Then Me.Add(c_tbl)
        Next
    End Sub

    ''' <summary>
    ''' Creates a read only version of the collection.
    ''' </summary>
    ''' <returns></returns>
    Public Shadows Function AsReadOnly() As TableReadOnlyCollection
        ' Shadows hides the base member rather than overriding it. A call through a base-typed
        ' reference gets the base AsReadOnly instead of this one.
        Return New TableReadOnlyCollection(Me)
    End Function
End Class
End Namespace
