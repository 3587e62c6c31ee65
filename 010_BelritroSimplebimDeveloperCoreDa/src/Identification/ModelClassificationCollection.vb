' Keeps a per-model index of which classifications are in use, recording for each classification
' key the integer keys of the tables and of the columns it is attached to. The Friend add and
' remove methods update those two index dictionaries, and each change that succeeds also updates
' _classifications, which holds the used classifications together with the ancestors added
' alongside them; enumeration and the Contains overloads read only that dictionary. Public queries
' turn the stored keys back into Table and ColumnBase objects through the parent model's tables,
' and can walk a classification's children to collect descendants' tables or columns too. After
' Dispose, any method that reaches CheckDisposed throws ObjectDisposedException.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification
Public NotInheritable Class ModelClassificationCollection
    Implements IEnumerable(Of ClassificationBase)

#Region "Fields"

    ' The parent model
    Private _parentModel As Model
    ' The collection of classifications
    Private _classifications As Dictionary(Of Integer, ClassificationBase)

    ' The tables of each elementary classification
    Private _elementaryClassifications As Dictionary(Of Integer, HashSet(Of Integer))

    ' The columns of each classification
    Private _elementaryColumns As Dictionary(Of Integer, HashSet(Of Integer))

    ''' <summary>
    ''' Set only by Dispose; CheckDisposed reads it so that later calls fail with
    ''' ObjectDisposedException instead of touching the released dictionaries.
    ''' </summary>
    Private _isDisposed As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a collection for the specified model.
    ''' </summary>
    ''' <param name="parentModel">A Model object.</param>
    Friend Sub New(parentModel As Model)
        ' All three dictionaries start empty and are filled only through the Friend
        ' AddToElementary methods, so a new collection enumerates nothing and Contains returns
        ' False for any key.
        _parentModel = parentModel
        _classifications = New Dictionary(Of Integer, ClassificationBase)()
        _elementaryClassifications = New Dictionary(Of Integer, HashSet(Of Integer))()
        _elementaryColumns = New Dictionary(Of Integer, HashSet(Of Integer))()
    End Sub

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Checks if the specified key is contained in the collection.
    ''' </summary>
    ''' <param name="key">The key to check.</param>
    ''' <returns>Returns True if the key is present in the collection, False otherwise.</returns>
    Public Function Contains(key As String) As Boolean
        Dim bCategoryContained As Boolean

        Dim catKey As Integer

        CheckDisposed()

        ' The string key is first resolved to the cube's integer category key; a key the cube does
        ' not know yields False without consulting this model's index.
        If _parentModel.Cube.Classifications _
            .TryGetKeyOfCategory(key, catKey) Then
            bCategoryContained = Contains(catKey)
        Else
            bCategoryContained = False
        End If

        Return bCategoryContained
    End Function

    ''' <summary>
    ''' Check if the item is contained in the collection or not.
    ''' </summary>
    ''' <param name="item">The classification to look for.</param>
    Public Function Contains(item As ClassificationBase) As Boolean
        ' Membership is decided by the integer key alone, so any ClassificationBase with the same
        ' KeyValue counts as contained.
        Return Contains(item.KeyValue)
    End Function

    Public Function Contains(key As ClassificationKey) As Boolean
        Return Contains(key.Value)
    End Function

    Friend Function Contains(keyValue As Integer) As Boolean
        CheckDisposed()

        ' Only _classifications is consulted, so an ancestor added by InsertInTree counts as
        ' contained even when no table or column uses it directly.
        Return _classifications.ContainsKey(keyValue)
    End Function

    Friend Function Contains(sourceKey As IdentificationSourceKey) As Boolean

        ' Linear scan over every classification in use; only SemanticClassification items are
        ' compared, by their Source.Key, so other kinds never match.
        For Each cls As ClassificationBase In Me
            If TypeOf cls Is SemanticClassification AndAlso
                DirectCast(cls, SemanticClassification).Source.Key = sourceKey Then
                Return True
            End If
        Next

        Return False
    End Function

#Region "Classification tree"

    ''' <summary>
    ''' Adds the classification and then climbs to its parent, stopping at the first key already
    ''' present, since anything already stored had its ancestors added when it went in. Example:
    ''' with P stored, inserting G whose parent is C (child of P) adds G, then C, then stops at P.
    ''' </summary>
    Private Sub InsertInTree(classification As ClassificationBase)
        If Not _classifications.ContainsKey(classification.KeyValue) Then
            _classifications.Add(classification.KeyValue, classification)

            If classification.HasParent Then
                InsertInTree(classification.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops the key from _classifications only when neither index still has an entry for it, so
    ''' callers must remove an emptied set from its index before calling. Parent entries are left as
    ''' they are.
    ''' </summary>
    Private Sub RemoveFromTree(classificationKeyValue As Integer)
        If (Not _elementaryClassifications.ContainsKey(classificationKeyValue)) AndAlso
            (Not _elementaryColumns.ContainsKey(classificationKeyValue)) Then
            _classifications.Remove(classificationKeyValue)
        End If
    End Sub

#End Region

#Region "Elementary classifications"

    ''' <summary>
    ''' Records that the table uses the classification directly. Returns False when the pair is
    ''' already recorded, leaving the tree untouched; on first use the classification and its
    ''' ancestors go into _classifications.
    ''' </summary>
    Friend Function AddToElementaryClassifications(classification As ClassificationBase, modelTable As Table) As Boolean
        Dim added As Boolean

        Dim tables As HashSet(Of Integer) = Nothing

        CheckDisposed()

        If _elementaryClassifications.TryGetValue(classification.KeyValue, tables) Then
            tables = _elementaryClassifications(classification.KeyValue)
        Else
            ' First table for this classification: the new set is registered before it is filled,
            ' so the stored set is the one that receives the key.
            tables = New HashSet(Of Integer)()
            _elementaryClassifications.Add(classification.KeyValue, tables)
        End If

        If tables.Contains(modelTable.KeyValue) Then
            added = False
        Else
            tables.Add(modelTable.KeyValue)

            InsertInTree(classification)

            added = True
        End If

        Return added
    End Function

    ''' <summary>
    ''' Returns False and changes nothing when the classification has no table set or the table is
    ''' not in it.
    ''' </summary>
    Friend Function RemoveFromElementaryClassifications(classificationKeyValue As Integer, tableKeyValue As Integer) As Boolean
        Dim tables As HashSet(Of Integer) = Nothing

        CheckDisposed()

        If _elementaryClassifications.TryGetValue(classificationKeyValue, tables) Then
            If tables.Contains(tableKeyValue) Then
                tables.Remove(tableKeyValue)

                ' Removing the empty set here is what lets RemoveFromTree drop the classification.
                ' Example: key 7 used by tables {3, 5}; removing 3 leaves {5} and 7 stays;
                ' removing 5 empties the set, drops key 7, and 7 leaves _classifications unless a
                ' column still uses it.
                If tables.Count = 0 Then
                    _elementaryClassifications.Remove(classificationKeyValue)
                End If

                RemoveFromTree(classificationKeyValue)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region

#Region "Classifiedtables - of a classification"

    ''' <summary>
    ''' Returns the tables having the classification in at least one column.
    ''' </summary>
    ''' <param name="key">The key of the classification.</param>
    ''' <returns>A collection of tables.</returns>
    Public Function GetUsedInTables(key As String) As Query.TableCollection

        Dim classification As ClassificationBase

        CheckDisposed()

        classification = _parentModel.Cube.Classifications _
            .Item(key)

        ' When the cube's Item returns Nothing for the key, an empty collection is returned
        ' instead of an error.
        If classification IsNot Nothing Then
            Return GetUsedInTables(classification)
        Else
            Return New Query.TableCollection()
        End If
    End Function

    ''' <summary>
    ''' Returns the tables having the classification in at least one column.
    ''' </summary>
    ''' <param name="classification">The classification.</param>
    ''' <returns>A collection of tables.</returns>
    Public Function GetUsedInTables(classification As ClassificationBase) As Query.TableCollection
        CheckDisposed()

        Return GetUsedInTables(CType(classification.Key, ClassificationKey))
    End Function

    Public Function GetUsedInTables(key As ClassificationKey) As Query.TableCollection
        Dim result As Query.TableCollection
        Dim allTables As ModelTableCollection

        Dim tableKeyValue As Integer
        Dim modelTable As Table
        Dim tables As HashSet(Of Integer)

        CheckDisposed()

        ' A classification with no direct table use gets a fresh empty collection; the stored set
        ' itself is never handed out.
        If _elementaryClassifications.TryGetValue(key.Value, tables) Then
            result = New Query.TableCollection()

            allTables = _parentModel.Tables
            modelTable = Nothing

            For Each tableKeyValue In tables
                ' Table keys that no longer resolve to a table of the model are skipped, so the
                ' result can be smaller than the stored set.
                If allTables.TryGetValue(tableKeyValue, modelTable) Then
                    result.Add(modelTable)
                End If
            Next

            Return result
        Else
            Return New Query.TableCollection()
        End If

    End Function

    ''' <summary>
    ''' With children, gathers the tables of the item and of every descendant; a leaf returns only
    ''' its direct tables. Example: P used in table 1 with child C used in table 2 gives tables 1
    ''' and 2 for P, and only table 2 for C.
    ''' </summary>
    Public Function GetClassifiedTables(item As ClassificationBase) As Query.TableCollection
        Dim result As Query.TableCollection

        If item.HasChildren Then
            result = New Query.TableCollection()
            MergeWithChildrenClassifiedTables(item, result)
        Else
            result = GetUsedInTables(item)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Depth first: merges the item's own tables, then recurses into each child, all into the
    ''' single collection passed in.
    ''' </summary>
    Private Sub MergeWithChildrenClassifiedTables(item As ClassificationBase, parentCollection As Query.TableCollection)
        parentCollection.Merge(GetUsedInTables(item))

        If item.HasChildren Then
            For Each child As ClassificationBase In item.Children
                MergeWithChildrenClassifiedTables(child, parentCollection)
            Next
        End If
    End Sub


#End Region

#End Region

#Region "Elementary columns"

    ''' <summary>
    ''' Same rules as the table index: False for an already recorded pair, and only a new pair
    ''' inserts the classification and its ancestors into the tree.
    ''' </summary>
    Friend Function AddToElementaryColumns(classification As ClassificationBase, column As ColumnBase) As Boolean
        Dim added As Boolean

        Dim columns As HashSet(Of Integer) = Nothing

        CheckDisposed()

        If _elementaryColumns.TryGetValue(classification.KeyValue, columns) Then
            columns = _elementaryColumns(classification.KeyValue)
        Else
            columns = New HashSet(Of Integer)
            _elementaryColumns.Add(classification.KeyValue, columns)
        End If

        If columns.Contains(column.KeyValue) Then
            added = False
        Else
            columns.Add(column.KeyValue)

            InsertInTree(classification)

            added = True
        End If

        Return added

    End Function

    ''' <summary>
    ''' Removes each column's current entries from the column index, then re-adds them crosswise:
    ''' the source column's classifications are recorded against the target column and the target's
    ''' against the source. Example: target classified A and source classified B ends with B listing
    ''' the target and A listing the source. All removals precede all adds, so a classification
    ''' whose set empties in between can leave _classifications and is re-inserted with its
    ''' ancestors by the adds. The columns' own Classifications are only read; the CType throws
    ''' InvalidCastException if one is not a ColumnClassificationCollection.
    ''' </summary>
    Friend Sub MergeClassifications(targetColumn As ColumnBase, sourceColumn As ColumnBase)
        Dim classification As ClassificationBase

        For Each classification In CType(targetColumn.Classifications, ColumnClassificationCollection)
            RemoveFromElementaryColumns(classification.KeyValue, targetColumn)
        Next

        For Each classification In CType(sourceColumn.Classifications, ColumnClassificationCollection)
            RemoveFromElementaryColumns(classification.KeyValue, sourceColumn)
        Next

        For Each classification In CType(sourceColumn.Classifications, ColumnClassificationCollection)
            AddToElementaryColumns(classification, targetColumn)
        Next

        For Each classification In CType(targetColumn.Classifications, ColumnClassificationCollection)
            AddToElementaryColumns(classification, sourceColumn)
        Next

    End Sub

    ''' <summary>
    ''' Takes the integer classification key but the column object; returns False when the
    ''' classification has no column set or the column key is not in it.
    ''' </summary>
    Friend Function RemoveFromElementaryColumns(classification As Integer, column As ColumnBase) As Boolean
        Dim columns As HashSet(Of Integer) = Nothing

        Dim result As Boolean

        CheckDisposed()

        If _elementaryColumns.TryGetValue(classification, columns) Then

            columns = _elementaryColumns(classification)

            If columns.Contains(column.KeyValue) Then
                columns.Remove(column.KeyValue)

                ' As for tables, the emptied set must be removed before RemoveFromTree checks, or
                ' the classification would stay in _classifications.
                If columns.Count = 0 Then
                    _elementaryColumns.Remove(classification)
                End If

                RemoveFromTree(classification)

                result = True
            Else
                result = False
            End If
        Else
            result = False
        End If

        Return result
    End Function

#End Region

#Region "Classified columns - of a classification"

    ''' <summary>
    ''' Returns the columns having the classification in.
    ''' </summary>
    ''' <param name="key">The key of the classification.</param>
    ''' <returns>A collection of columns.</returns>
    Public Function GetUsedInColumns(key As String) As Query.ColumnCollection
        Dim classification As ClassificationBase

        CheckDisposed()

        classification = _parentModel.Cube.Classifications _
            .Item(key)

        ' An unknown string key gives an empty collection rather than an exception.
        If classification IsNot Nothing Then
            Return GetUsedInColumns(classification)
        Else
            Return New Query.ColumnCollection()
        End If
    End Function

    ''' <summary>
    ''' Returns the columns having the classification in.
    ''' </summary>
    ''' <param name="classification">The classification.</param>
    ''' <returns>A collection of columns.</returns>
    Public Function GetUsedInColumns(classification As ClassificationBase) As Query.ColumnCollection
        CheckDisposed()

        Return GetUsedInColumns(classification.Key)
    End Function

    Public Function GetUsedInColumns(key As ClassificationKey) As Query.ColumnCollection
        Dim result As Query.ColumnCollection

        Dim allTables As ModelTableCollection

        Dim columnKeyValue As Integer

        Dim column As ColumnBase

        Dim columns As HashSet(Of Integer)

        CheckDisposed()

        ' A classification with no direct column use gets a fresh empty collection.
        If _elementaryColumns.TryGetValue(key.Value, columns) Then

            result = New Query.ColumnCollection()

            allTables = _parentModel.Tables
            column = Nothing

            For Each columnKeyValue In columns
                ' Columns are looked up by key across all tables of the model; keys that no longer
                ' resolve are left out.
                If allTables.TryGetColumn(columnKeyValue, column) Then
                    result.Add(column)
                End If
            Next

            Return result
        Else
            Return New Query.ColumnCollection
        End If
    End Function

    ''' <summary>
    ''' Same shape as GetClassifiedTables: with children the item's and all descendants' columns are
    ''' merged, otherwise only its direct columns are returned.
    ''' </summary>
    Public Function GetClassifiedColumns(item As ClassificationBase) As Query.ColumnCollection
        Dim result As Query.ColumnCollection

        If item.HasChildren Then
            result = New Query.ColumnCollection()

            MergeWithChildrenClassifiedColumns(item, result)
        Else
            result = GetUsedInColumns(item)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Depth first, filling the one collection passed in, own columns before those of the children.
    ''' </summary>
    Private Sub MergeWithChildrenClassifiedColumns(item As ClassificationBase, parentCollection As Query.ColumnCollection)
        parentCollection.Merge(GetUsedInColumns(item))

        If item.HasChildren Then
            For Each child As ClassificationBase In item.Children
                MergeWithChildrenClassifiedColumns(child, parentCollection)
            Next
        End If
    End Sub

#End Region

#Region "IEnumerable"

    Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
        ' Enumerates the live _classifications values, including ancestors that are used only
        ' through descendants; adding or removing entries while enumerating makes the Dictionary
        ' enumerator throw.
        Return _classifications.Values.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The non-generic enumerator delegates to the generic one, so both walk the same values.
        Return GetEnumerator()
    End Function

#End Region

#Region "Disposing"

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Safe to call repeatedly; only the first call clears and releases the dictionaries and the
    ''' model reference. Being Friend, it can be called only from within this assembly.
    ''' </summary>
    Friend Sub Dispose()
        If Not IsDisposed Then
            _parentModel = Nothing
            _classifications.Clear()
            _classifications = Nothing
            _elementaryClassifications.Clear()
            _elementaryClassifications = Nothing
            _elementaryColumns.Clear()
            _elementaryColumns = Nothing
            _isDisposed = True
        End If
    End Sub

    Private Sub CheckDisposed()
        If IsDisposed Then
            ' The exception names the runtime type of the collection.
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End If
    End Sub

#End Region

End Class
End Namespace
