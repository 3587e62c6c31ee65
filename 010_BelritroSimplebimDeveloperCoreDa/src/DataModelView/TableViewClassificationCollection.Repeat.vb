Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView
''' <summary>
''' Holds the classification-to-table links of one view, by key rather than by object reference.
''' </summary>
Public NotInheritable Class TableViewClassificationCollection

    Private _dataModelView As ModelView

    ''' <summary>
    ''' Maps a classification key to the keys of its linked tables. A set is never kept empty: an
    ''' entry is created only together with its first table key, and it is removed when its last key
    ''' goes. Every key present therefore means at least one link.
    ''' </summary>
    Private _classificationTableKeys As Dictionary(Of Int32, HashSet(Of Int32))

    Friend Sub New(ByVal model As ModelView)
        _dataModelView = model
        _classificationTableKeys = New Dictionary(Of Int32, HashSet(Of Int32))
    End Sub
    
    ''' <summary>
    ''' Layout: classification count, then for each classification its key, its table count and its
    ''' table keys. Order follows dictionary enumeration.
    ''' </summary>
    Friend Sub Save(ByVal writer As StreamSectionWriter)
        writer.Write(_classificationTableKeys.Count)
        For Each keyValuePair As KeyValuePair(Of Int32, HashSet(Of Int32)) In _classificationTableKeys
            writer.Write(keyValuePair.Key)
            writer.Write(keyValuePair.Value.Count)
            For Each tableKeyValue As Int32 In keyValuePair.Value
                writer.Write(tableKeyValue)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Replaces all links with a copy of another collection's links. Keys are resolved against this
    ''' view, and tables not in its InScopeTables are dropped. It uses AddInternal, so the view is
    ''' not notified of the copied links.
    ''' </summary>
    Friend Sub Load(ByVal tableViewClassificationCollection As TableViewClassificationCollection)
        _classificationTableKeys = New Dictionary(Of Int32, HashSet(Of Int32))
        For Each keyValuePair In tableViewClassificationCollection._classificationTableKeys
            Dim classification = CType(_dataModelView.Cube.Classifications(keyValuePair.Key), ClassificationBase)
            Dim table As TableView = Nothing
            For Each tableKeyValue In keyValuePair.Value
                table = CType(_dataModelView.InScopeTables(tableKeyValue), TableView)
                If table IsNot Nothing Then
                    AddInternal(classification, table)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds a classification to the table.
    ''' </summary>
    ''' <param name="classification">Classification to be added to the table.</param>
    ''' <param name="table">Table to be added to the classification.</param>
    Public Function Add(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
        ValidateObjectState()

        ' The view is notified only for a new link. Adding an existing link returns False and
        ' changes nothing.
        If AddInternal(classification, table)
            _dataModelView.AddClassificationToTable(classification, table)
            Return True
        End If

        Return False
    End Function

    Private Function AddInternal(ClassificationItem As ClassificationBase, Table As TableView) As Boolean
        Dim classificationTableKeys As HashSet(Of Int32)

        If Not _classificationTableKeys.TryGetValue(ClassificationItem.KeyValue, classificationTableKeys) Then
            classificationTableKeys = New HashSet(Of Int32)
            _classificationTableKeys.Add(ClassificationItem.KeyValue, classificationTableKeys)
        End If

        If classificationTableKeys.Contains(Table.KeyValue) Then
            Return False
        End If

        classificationTableKeys.Add(Table.KeyValue)
        Return True
    End Function

    ''' <summary>
    ''' Removes a classification from the table.
    ''' </summary>
    ''' <param name="classification">Classification to be removed from the table.</param>
    ''' <param name="table">Table to be removed from the classification.</param>
    Public Function Remove(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
        ValidateObjectState()

        ' The view is notified only when the link existed. A missing classification or table
        ' returns False.
        If RemoveInternal(classification, table)
            _dataModelView.RemoveClassificationFromTables(classification, table)
            Return True
        End If

        Return False
    End Function

    Private Function RemoveInternal(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
        Dim classificationTableKeys As HashSet(Of Int32)

        If Not _classificationTableKeys.TryGetValue(classification.KeyValue, classificationTableKeys) Then
            Return False
        End If

        If Not classificationTableKeys.Contains(table.KeyValue) Then
            Return False
        End If

        classificationTableKeys.Remove(table.KeyValue)

        ' Drops the entry with its last table, so ContainsKey keeps meaning "has at least one
        ' table".
        If classificationTableKeys.Count = 0 Then
            _classificationTableKeys.Remove(classification.KeyValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks whether the table has the classification.
    ''' </summary>
    ''' <param name="classification">Classification whose presence is checked for the table.</param>
    ''' <param name="table">Table whose is checked for the classification.</param>
    Public Function HasClassification(ByVal classification As ClassificationBase, ByVal table As TableView) As Boolean
        ValidateObjectState()
        Dim classificationTableKeys As HashSet(Of Int32) = Nothing
        If _classificationTableKeys.TryGetValue(classification.KeyValue, classificationTableKeys) Then
            Return classificationTableKeys.Contains(table.KeyValue)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks whether the classification corresponds to at least one table.
    ''' </summary>
    ''' <param name="classification">Classification whose tables are checked.</param>
    ''' <param name="includeChildClassifications">If true then the classification children are also considered, otherwise the only the classification is considered.</param>
    Public Function HasClassifiedTables(ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean) As Boolean
        ValidateObjectState()

        If includeChildClassifications Then
            ' Needed because GetClassificationAndAllChildren adds only descendants, never the
            ' classification passed in.
            If _classificationTableKeys.ContainsKey(classification.KeyValue) Then
                Return True
            End If

            Dim classificationAndAllChildren As New List(Of ClassificationBase)
            GetClassificationAndAllChildren(classification, classificationAndAllChildren)

            ' ContainsKey is enough because stored sets are never empty.
            For Each childClassification As ClassificationBase In classificationAndAllChildren
                If _classificationTableKeys.ContainsKey(childClassification.KeyValue) Then
                    Return True
                End If
            Next

            Return False
        Else
            Return _classificationTableKeys.ContainsKey(classification.KeyValue)
        End If
    End Function

    ''' <summary>
    ''' Returns all the tables which have a given classification associated to them.
    ''' </summary>
    ''' <param name="classification">The classification whose tables will be retrieved.</param>
    ''' <returns>Returns all the tables which have a given classification associated to them.</returns>
    Public Function ClassifiedTables(ByVal classification As ClassificationBase) As TableViewCollection
        Return ClassifiedTables(classification, False)
    End Function

    ''' <summary>
    ''' Returns all the tables which have a given classification or its children associated to them.
    ''' </summary>
    ''' <param name="classification">The classification whose tables will be retrieved.</param>
    ''' <param name="includeChildClassifications">Indicates whether the classification children will be considered for their associated tables. </param>
    Public Function ClassifiedTables(ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean) As TableViewCollection
        ValidateObjectState()

        Dim classifications As New List(Of ClassificationBase)

        ' Added by hand because the descendant walk leaves out the starting classification.
        classifications.Add(classification)
        If includeChildClassifications Then
            GetClassificationAndAllChildren(classification, classifications)
        End If

        Dim result As New TableViewCollection
        For Each classificationItem As ClassificationBase In classifications
            Dim classificationTableKeys As HashSet(Of Int32) = Nothing
            If _classificationTableKeys.TryGetValue(classificationItem.KeyValue, classificationTableKeys) Then
                Dim dataModelView As TableView = Nothing
                For Each tableKeyValue As Int32 In classificationTableKeys
                    ' Only tables found in FilteredInTables are returned. Links to tables filtered
                    ' out of the view are kept but not listed.
                    dataModelView = CType(_dataModelView.FilteredInTables.Item(tableKeyValue), TableView)
                    If dataModelView IsNot Nothing Then
                        result.Add(dataModelView)
                    End If
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Appends every descendant depth-first, each parent before its children. The starting
    ''' classification itself is not added.
    ''' </summary>
    Private Sub GetClassificationAndAllChildren(ByVal classification As ClassificationBase, ByVal result As List(Of ClassificationBase))
        If classification.HasChildren Then
            For Each childClassification As ClassificationBase In classification.Children
                result.Add(childClassification)
                GetClassificationAndAllChildren(childClassification, result)
            Next
        End If
    End Sub


#Region "IDisposable"

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    Private _isDisposed As Boolean

    ''' <summary>
    ''' Safe to call more than once. Afterwards every public member except IsDisposed throws
    ''' ObjectDisposedException.
    ''' </summary>
    Friend Sub Dispose()
        If _isDisposed Then
            Return
        End If

        _classificationTableKeys.Clear()

        _classificationTableKeys = Nothing
        _dataModelView = Nothing
        _isDisposed = True
    End Sub

    Private Sub ValidateObjectState()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End If
    End Sub

#End Region

End Class
End Namespace
