Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports System.Collections.Generic

Namespace Identification

  ''' <summary>
  ''' The ModelClassificationCollection represents a collection of ClassificationBase-objects being assigned to a Model instance.
  ''' Through this, it enables access to the ClassificationBase-objects being assigned directly or indirectly (by using any
  ''' child classification with any classification) 
  ''' to a Table, to a Column or to a ColumnClassificationCollection.
  ''' </summary>
  Public NotInheritable Class ModelClassificationCollection
    Implements IEnumerable(Of ClassificationBase)

    Private oHost As Model


    ''' <summary>
    ''' 1st key: Classification-ID, 2nd key: Table-Row-Pos.
    ''' </summary>
    Private oUsedTables As Dictionary(Of Integer, HashSet(Of Integer))

    ''' <summary>
    ''' 1st key: Classification-ID, 2nd key: Column-ID
    ''' </summary>
    Private oUsedColumns As Dictionary(Of Integer, HashSet(Of Integer))


    ''' <summary>
    ''' Keyed by ClassificationID. Holds every classification recorded through TableIsClassifiedBy
    ''' or ColumnIsClassifiedBy together with its parents, so it can contain parents that are not
    ''' assigned anywhere directly.
    ''' </summary>
    Private oClassifications As Dictionary(Of Integer, ClassificationBase)

    Private m_disposed As Boolean = False

    ''' <summary>
    ''' The parent model is kept to resolve classification keys through its Cube and to look up
    ''' tables and columns by key.
    ''' </summary>
    Friend Sub New(ByVal parentModel As Model)

      '
      ' WhereUsed
      '
      oUsedTables = New Dictionary(Of Integer, HashSet(Of Integer))
      oUsedColumns = New Dictionary(Of Integer, HashSet(Of Integer))

      '
      ' Classifications
      '
      oHost = parentModel
      oClassifications = New Dictionary(Of Integer, ClassificationBase)

    End Sub


    ' #############################################################################################
    ' ### Functions ###
    ' #############################################################################################


    ''' <summary>
    ''' Tests the input-string as IdentificationID and returns true if at least one ClassificationItem in the collection
    ''' contains such a classification from any source.
    ''' </summary>
    Public Function Contains(ByVal key As String) As Boolean
      Me.ThrowIfDisposed()

      Dim classId As Integer

      ' A key that does not resolve to a classification gives False instead of an exception.
      If Not Me.oHost.Cube.Classifications.TryGetKeyValue(key, classId) Then
        Return False
      End If

      Return Me.Contains(classId)

    End Function

    ''' <summary>
    ''' Returns true, if the collection contains the specified classification.
    ''' </summary>
    Public Function Contains(ByVal item As ClassificationBase) As Boolean

      Return Me.Contains(item.GetKey)

    End Function

    ''' <summary>
    ''' Returns true, if the collection contains the classification with the specified key.
    ''' </summary>
    Public Function Contains(ByVal key As ClassificationKey) As Boolean

      Return Me.Contains(key.Value)

    End Function

    ''' <summary>
    ''' True also for a parent that only came in through a child's assignment, because
    ''' oClassifications holds the parents as well.
    ''' </summary>
    Friend Function Contains(ByVal classificationID As Integer) As Boolean
      Me.ThrowIfDisposed()

      Return Me.oClassifications.ContainsKey(classificationID)

    End Function

    ''' <summary>
    ''' Linear scan over every classification in the collection, parents included; only
    ''' SemanticClassification items are compared by source.
    ''' </summary>
    Friend Function ContainsClassificationFrom(ByVal sourceKey As IdentificationSourceKey) As Boolean

      For Each classItem As ClassificationBase In Me

        If TypeOf classItem Is SemanticClassification AndAlso DirectCast(classItem, SemanticClassification).Source.Key = sourceKey Then
          Return True
        End If

      Next

      Return False

    End Function

    ''' <summary>
    ''' Adds the item and then walks up its parents. The walk stops at the first ID already present,
    ''' so a shared chain of parents is added only once.
    ''' </summary>
    Private Sub AddClassification(ByVal item As ClassificationBase)
      If Me.oClassifications.ContainsKey(item.GetKey) Then
        Return
      End If

      ' The item is added before recursing, so a parent chain that leads back to an already added
      ' item ends here instead of looping.
      Me.oClassifications.Add(item.GetKey, item)

      If item.HasParent Then
        Me.AddClassification(item.Parent)
      End If

    End Sub

    ''' <summary>
    ''' A classification stays in oClassifications while any table or column index still holds its
    ''' ID. This relies on the index dictionaries never keeping an empty set for an ID. Only the
    ''' given ID is dropped; parents added with it are not touched here.
    ''' </summary>
    Private Sub RemoveUnusedClassification(ByVal classificationId As Integer)
      If oUsedColumns.ContainsKey(classificationId) OrElse oUsedTables.ContainsKey(classificationId) Then
        Return
      End If
      Me.oClassifications.Remove(classificationId)

    End Sub

#Region " IsClassifiedBy, IsNotClassifiedBy Functions "

    ''' <summary>
    ''' Returns True only when the pairing is new. A second call for the same classification and
    ''' table row returns False and changes nothing.
    ''' </summary>
    Friend Function TableIsClassifiedBy(ByVal item As ClassificationBase, ByVal row As Table) As Boolean
      Dim classificationTableIndex As HashSet(Of Integer)

      Me.ThrowIfDisposed()

      ' The set is created before the duplicate check, but it is filled right after, so no empty
      ' set is left behind.
      If Not Me.oUsedTables.TryGetValue(item.GetKey, classificationTableIndex) Then
        classificationTableIndex = New HashSet(Of Integer)
        Me.oUsedTables.Add(item.GetKey, classificationTableIndex)
      End If

      If classificationTableIndex.Contains(row.KeyValue) Then
        Return False
      End If

      Me.AddClassification(item)
      classificationTableIndex.Add(row.KeyValue)
      Return True

    End Function

    ''' <summary>
    ''' Returns False when the pairing was never recorded, so removing twice is harmless.
    ''' </summary>
    Friend Function TableIsNotClassifiedBy(ByVal classificationId As Integer, ByVal tableRowKey As Integer) As Boolean
      Dim classificationTableIndex As HashSet(Of Integer)

      Me.ThrowIfDisposed()

      If Not Me.oUsedTables.TryGetValue(classificationId, classificationTableIndex) Then
        Return False
      End If

      If (Not classificationTableIndex.Contains(tableRowKey)) Then
        Return False
      End If

      classificationTableIndex.Remove(tableRowKey)

      ' The ID is removed once its last table is gone. RemoveUnusedClassification treats a key
      ' present in the index as "in use", so an empty set must not stay.
      If classificationTableIndex.Count = 0 Then
        Me.oUsedTables.Remove(classificationId)
      End If

      Me.RemoveUnusedClassification(classificationId)

      Return True

    End Function

    ''' <summary>
    ''' Gets a TableCollection that represents a collection of Table-objects associated by
    ''' having the specified classification assigned.
    ''' </summary>
    ''' <param name="key">The <b>Classification ID</b> (as specified in <see cref="Table.IdentificationID">Table.IdentificationID</see>)
    ''' of whole the classification to query</param>
    ''' <returns>Returns a TableCollection of linked Table-objects, or an empty TableCollection if the key is not a valid Classification ID</returns>
    Public Function GetUsedInTables(ByVal key As String) As TableCollection

      Dim classificationItem As ClassificationBase

      Me.ThrowIfDisposed()

      ' The indexer's result is checked for Nothing below, so an unknown key yields an empty
      ' collection.
      classificationItem = Me.oHost.Cube.Classifications(key)

      ' key is not a valid Classification ID
      If classificationItem Is Nothing Then
        Return New TableCollection
      End If

      Return Me.GetUsedInTables(classificationItem)

    End Function

    ''' <summary>
    ''' Gets a TableCollection that represents a collection of Table-object associated by
    ''' having the specified classification attribute assigned.
    ''' </summary>
    ''' <param name="classification">A <b>ClassificationBase</b>-object that specifies the classification for which assigned tables 
    ''' are to be found</param>
    ''' <returns>Returns a TableCollection of linked Table-objecs associated
    ''' by the specified classification attribute</returns>
    ''' <remarks>
    ''' This overload ensures type safety.
    ''' </remarks>
    Public Function GetUsedInTables(ByVal classification As ClassificationBase) As TableCollection
      Me.ThrowIfDisposed()

      Return Me.GetUsedInTables(classification.Key)

    End Function


    ''' <summary>
    ''' Gets a TableCollection that represents a collection of Table-objects associated by
    ''' having the specified classification assigned.
    ''' </summary>
    ''' <param name="key">A <b>ClassificationKey</b>-object that specifies the classification for which assigned 
    ''' tables are to be found</param>
    ''' <returns>Returns a TableCollection of linked Table-objecs associated
    ''' by the specified classification.</returns>
    ''' <remarks>
    ''' This overload ensures type safety.
    ''' </remarks>
    Public Function GetUsedInTables(ByVal key As ClassificationKey) As TableCollection
      Me.ThrowIfDisposed()

      Dim currentIndex As ModelTableCollection

      currentIndex = Me.oHost.Tables

      Dim result As TableCollection
      Dim currentTable As Table

      Dim classificationTableIndex As HashSet(Of Integer)

      currentTable = Nothing

      ' key.Value is looked up as the classification ID, the same number the index was filled
      ' with.
      If Me.oUsedTables.TryGetValue(key.Value, classificationTableIndex) Then

        result = New TableCollection

        For Each iTableRowKey As Integer In classificationTableIndex

          ' Row keys that no longer resolve in the host's tables are skipped without error, so the
          ' result can be smaller than the index set.
          If currentIndex.TryGetTable(iTableRowKey, currentTable) Then
            result.Add(currentTable)
          End If

        Next

        Return result
      End If

      Return New TableCollection

    End Function

#Region "GetClassifiedTable"

    ''' <summary>
    ''' Gets a TableCollection that represents a collection of Table-objects associated by
    ''' having the specified classification attribute assigned.
    ''' </summary>
    ''' <param name="item">A <b>ClassificationBase</b>-object that specifies the classification for which assigned 
    ''' tables are to be found</param>
    ''' <returns>Returns a TableCollection of linked Table-objecs associated
    ''' by the specified classification attribute.</returns>
    ''' <remarks>
    ''' This overload ensures type safety. If the classification item 
    ''' represents a Classification Folder (<see cref="ClassificationFolder"/>), then this function will return reference to all tables
    ''' used in child-items recursive.
    ''' </remarks>
    Public Function GetClassifiedTables(ByVal item As ClassificationBase) As TableCollection

      Dim result As TableCollection

      ' A classification without children gives only its own direct tables.
      If Not item.HasChildren Then
        Return Me.GetUsedInTables(item)
      End If

      result = New TableCollection

      Me.CollectClassifiedTables(item, result)
      Return result

    End Function

    Private Sub CollectClassifiedTables(ByVal item As ClassificationBase, ByVal result As TableCollection)

      ' The item's own tables are included before its children's. For a folder F with children A
      ' and B, the result merges the tables of F, A and B.
      result.Merge(Me.GetUsedInTables(item))

      If Not item.HasChildren Then
        Return
      End If

      For Each iChild As ClassificationBase In item.Children
        Me.CollectClassifiedTables(iChild, result)
      Next

    End Sub

#End Region

#End Region

#Region " IsModelColumnClassifiedBy, IsModelColumnNotClassifiedBy Functions "

    ''' <summary>
    ''' Same rules as TableIsClassifiedBy, keyed by column.Key. A repeated pairing returns False.
    ''' </summary>
    Friend Function ColumnIsClassifiedBy(ByVal item As ClassificationBase, ByVal column As ColumnBase) As Boolean

      ' # identification item 
      Dim classificationColumnId As HashSet(Of Integer)

      Me.ThrowIfDisposed()

      ' # test if the classification-ID is already used by the list
      ' # if not, create a new one
      If Not Me.oUsedColumns.TryGetValue(item.GetKey, classificationColumnId) Then
        classificationColumnId = New HashSet(Of Integer)
        Me.oUsedColumns.Add(item.GetKey, classificationColumnId)
      End If

      ' # if the current classificationcolumnId already contains the requested id, 
      ' #   then return false
      If classificationColumnId.Contains(column.KeyValue) Then
        Return False
      End If

      Me.AddClassification(item)

      ' # add the column to the list of columns using the classification-item
      classificationColumnId.Add(column.KeyValue)
      Return True

    End Function


    ''' <summary>
    ''' Mirrors TableIsNotClassifiedBy. An unknown classification or column returns False and leaves
    ''' the indexes unchanged.
    ''' </summary>
    Friend Function ColumnIsNotClassifiedBy(ByVal classificationId As Integer, ByVal column As ColumnBase) As Boolean

      Me.ThrowIfDisposed()

      ' # try to get the classificationColumnId
      ' # if this fails, then we've to return false as no classification can be deleted, that has not been added before.
      Dim classificationColumnId As HashSet(Of Integer)
      If Not Me.oUsedColumns.TryGetValue(classificationId, classificationColumnId) Then
        Return False
      End If

      ' # if the list of children has been found by trygetvalue(), 
      ' # but doesn't has the current column as child, then return false
      If Not classificationColumnId.Contains(column.KeyValue) Then
        Return False
      End If

      ' # if we haven't returned at here, then the classificationColumnId key exists and the children 
      ' # list contains the requested column

      ' # remove the column from the list of columnIDs
      classificationColumnId.Remove(column.KeyValue)

      ' # if the classificationColumnId no longer has any children, then remove the classificationColumnId 
      ' #   from the list of classificationColumnIds
      If classificationColumnId.Count = 0 Then
        ' Dropping the empty set keeps the "key present means used" rule that
        ' RemoveUnusedClassification depends on.
        Me.oUsedColumns.Remove(classificationId)
      End If

      Me.RemoveUnusedClassification(classificationId)

      Return True

    End Function

#Region " GetModelColumnsClassifiedByClassification functions "

    ''' <summary>
    ''' Gets a ColumnCollection that represents a collection of Column-object associated by
    ''' having the specified classification attribute assigned.
    ''' </summary>
    ''' <param name="key">The <b>Identification ID</b> (as specified in <see cref="Column.IdentificationID">Column.IdentificationID</see>)
    ''' of whole the classification to query</param>
    ''' <returns>Returns a ColumnCollection of linked Column-objecs associated
    ''' by the specified classification ID, or an empty ColumnCollection if the key is not a valid Classification ID</returns>
    Public Function GetUsedInColumns(ByVal key As String) As Query.ColumnCollection

      Dim classificationItem As ClassificationBase = Nothing

      Me.ThrowIfDisposed()

      ' Unknown keys are checked for Nothing below and give an empty collection.
      classificationItem = Me.oHost.Cube.Classifications(key)

      If classificationItem Is Nothing Then
        Return New Query.ColumnCollection
      End If

      Return Me.GetUsedInColumns(classificationItem)

    End Function

    ''' <summary>
    ''' Gets a ColumnCollection that represents a collection of Column-object associated by having the 
    ''' specified classification attribute assigned.
    ''' </summary>
    ''' <param name="classification">A <b>ClassificationBase</b>-object that specifies the classification for which assigned 
    ''' columns are to be found</param>
    ''' <returns>Returns a ColumnCollection of linked Column-objecs associated
    ''' by the specified classification</returns>
    ''' <remarks>
    ''' This overload ensures type safety.
    ''' </remarks>
    Public Function GetUsedInColumns(ByVal classification As ClassificationBase) As Query.ColumnCollection
      Me.ThrowIfDisposed()

      Return Me.GetUsedInColumns(classification.Key)

    End Function

    ''' <summary>
    ''' Gets a ColumnCollection that represents a collection of Column-objects associated by having the 
    ''' specified classification assigned.
    ''' </summary>
    ''' <param name="key">A <b>ClassificationKey</b>-object that specifies the classification for which assigned 
    ''' columns are to be found</param>
    ''' <returns>Returns a ColumnCollection of linked Column-objecs associated
    ''' by the specified classification.</returns>
    ''' <remarks>
    ''' This overload ensures type safety.
    ''' </remarks>
    Public Function GetUsedInColumns(ByVal key As ClassificationKey) As Query.ColumnCollection
      Me.ThrowIfDisposed()

      Dim currentIndex As ModelTableCollection

      currentIndex = Me.oHost.Tables

      Dim result As Query.ColumnCollection
      Dim currentColumn As ColumnBase
      Dim columnID As Integer

      Dim columnIDs As HashSet(Of Integer)

      currentColumn = Nothing

      ' An unknown classification gives an empty collection, not Nothing.
      If Me.oUsedColumns.TryGetValue(key.Value, columnIDs) Then

        result = New Query.ColumnCollection

        For Each columnID In columnIDs

          ' Column IDs that no longer resolve through the host's table collection are skipped.
          If currentIndex.TryGetColumn(columnID, currentColumn) Then
            result.Add(currentColumn)
          End If

        Next

        Return result

      End If

      Return New Query.ColumnCollection

    End Function


#Region "GetClassifiedColumn"

    ''' <summary>
    ''' Gets a ColumnCollection that represents a collection of Column-objects associated by
    ''' having the specified classification attribute assigned.
    ''' </summary>
    ''' <param name="item">A <b>ClassificationBase</b>-object that specifies the classification for which assigned 
    ''' columns are to be found</param>
    ''' <returns>Returns a ColumnCollection of linked Column-objecs associated
    ''' by the specified classification attribute.</returns>
    ''' <remarks>If the classification item 
    ''' represents a Classification Folder (<see cref="ClassificationFolder"/>), then this function will return reference to all columns
    ''' used in child-items recursive</remarks>
    Public Function GetClassifiedColumns(ByVal item As ClassificationBase) As Query.ColumnCollection

      Dim result As Query.ColumnCollection

      ' A classification without children gives only its own direct columns.
      If Not item.HasChildren Then
        Return Me.GetUsedInColumns(item)
      End If

      result = New Query.ColumnCollection

      Me.CollectClassifiedColumns(item, result)
      Return result

    End Function

    Private Sub CollectClassifiedColumns(ByVal item As ClassificationBase, ByVal result As Query.ColumnCollection)

      ' Same walk as CollectClassifiedTables: the item itself first, then each child recursively,
      ' all merged into one result.
      result.Merge(Me.GetUsedInColumns(item))

      If Not item.HasChildren Then
        Return
      End If

      For Each iChild As ClassificationBase In item.Children
        Me.CollectClassifiedColumns(iChild, result)
      Next

    End Sub

#End Region

#End Region

#End Region


#Region " Enumerator functions "
    ''' <summary>
    ''' Enumerates oClassifications, so parents that were added indirectly are listed too.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ClassificationBase) Implements System.Collections.Generic.IEnumerable(Of ClassificationBase).GetEnumerator
      Return Me.oClassifications.Values.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return Me.GetEnumerator()
    End Function
#End Region

#Region " IDisposable Support "

    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return Me.m_disposed
      End Get
    End Property

    ''' <summary>
    ''' Calling this again does nothing. Afterwards every member that calls ThrowIfDisposed raises
    ''' ObjectDisposedException.
    ''' </summary>
    Friend Sub Dispose()

      If Me.IsDisposed Then
        Return
      End If

      If Not Me.oClassifications Is Nothing Then
        Me.oClassifications.Clear()
        Me.oClassifications = Nothing
      End If

      If Not Me.oUsedColumns Is Nothing Then
        Me.oUsedColumns.Clear()
        Me.oUsedColumns = Nothing
      End If

      If Not Me.oUsedTables Is Nothing Then
        Me.oUsedTables.Clear()
        Me.oUsedTables = Nothing
      End If

      If Not Me.oHost Is Nothing Then
        Me.oHost = Nothing
      End If

      ' The flag is set last, after all indexes have been released.
      Me.m_disposed = True

    End Sub

    Private Sub ThrowIfDisposed()
      If Me.IsDisposed Then
        Throw New System.ObjectDisposedException(Me.GetType.FullName)
      End If
    End Sub

#End Region

  End Class

End Namespace
