#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Runtime

#End Region

Partial Public Class IncludeExcludeEngine

#Region "Fields"

#End Region

#Region "Properties"

#Region "Shared, ReadOnly"

  ''' <summary>
  ''' Classifies the rows of <paramref name="items"/> with respect to Included/Excluded classification as NotDecidedYet.
  ''' </summary>
  ''' <param name="items"></param>
  ''' <remarks>Classification as NotDecidedYet is achieved as an undoable operation.</remarks>
  Public Shared Sub ClassifyRowViewsAsNotDecideYet(ByVal items As IEnumerable(Of DataModelView.RowView))
    If items Is Nothing Then Return
    Dim itemCollection As RowViewCollection

    ' An existing RowViewCollection is used as is. Any other sequence is copied into a new
    ' collection once, so it is not enumerated for every command.
    If TypeOf items Is RowViewCollection Then
      itemCollection = CType(items, RowViewCollection)
    Else
      itemCollection = New RowViewCollection(items)
    End If

    ' An empty input returns before any undo scope is opened, so no empty undo step is recorded.
    If itemCollection.Count = 0 Then Return

    ' The cube comes from the first item only, so all items are expected to belong to the same
    ' cube and model view.
    Dim cube As Cube = itemCollection.First.Table.Cube

    Dim cm As CommandEngine = CommandEngine.Create

    Dim hasUndoScope As Boolean
    ' The trailing BeginUndoScope belongs to the Else branch, so a scope is opened only when
    ' none is active. The two removals and the add then undo as one step, or join the caller's
    ' scope.
    If cm.IsInUndoScope Then hasUndoScope = True Else hasUndoScope = False : cm.BeginUndoScope()

    Dim removeCmd As RemoveRowViewClassification

    ' Included and Excluded are removed before NotDecidedYet is added, so each row ends with
    ' NotDecidedYet and neither of the other two classifications.
    removeCmd = New RemoveRowViewClassification(itemCollection.First.Table, CType(IncludedClassification(cube), ClassificationBase), itemCollection)
    CommandEngine.Create.DoModelViewCommandWithUndo(items.First.Table.ModelView, removeCmd)
    removeCmd = New RemoveRowViewClassification(itemCollection.First.Table, CType(ExcludedClassification(cube), ClassificationBase), itemCollection)
    CommandEngine.Create.DoModelViewCommandWithUndo(items.First.Table.ModelView, removeCmd)

    Dim addCmd As AddRowViewClassification = New AddRowViewClassification(itemCollection, CType(NotDecidedYetClassification(cube), ClassificationBase))
    CommandEngine.Create.DoModelViewCommandWithUndo(items.First.Table.ModelView, addCmd)

    ' Only a scope opened by this call is closed here. A caller's scope stays open for the
    ' caller to end.
    If hasUndoScope = False Then cm.EndUndoScope()
  End Sub

#End Region


#Region "ModelView"

#Region "Included As Filtered In And Include"


  ''' <summary>
  ''' <para>Determines whether a given RowView <paramref name="item"/> is filtered in and included in the ModelView.</para>
  ''' <para>When the ModelView is not defined as yet, the method determines whether a given RowView is filtered in
  ''' and included.</para>
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>True if a given RowView is filtered in and included, false otherwise</returns>
  Public Function IsRowViewFilteredInAndIncluded(ByVal item As DataModelView.RowView) As Boolean
    ' Before loading, the filter state is ignored and only the classification decides. After
    ' loading, a filtered-out row is never included.
    If _loaded = False Then
      Return Me.IsRowViewIncluded(item)
    Else
      If item.IsFilteredIn = False Then Return False
      Return Me.IsRowViewIncluded(item)
    End If
  End Function

#End Region

#Region "Included As Element or Container or Model"

  ''' <summary>
  ''' <para>Determines whether a given <paramref name="item"/> is included.</para>
  ''' <para>An item is considered "included" when it does not have Excluded classification or has Included classification.</para>
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>true if <paramref name="item"/> is included, false otherwise</returns>
  Public Function IsRowViewIncluded(ByVal item As DataModelView.RowView) As Boolean
    Dim tableStatus As TableViewIncludeStatus = Nothing
    ' A table with no status entry counts as not included. Through IsRowViewExcluded, its rows
    ' then count as excluded.
    If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Table.Key.Value, tableStatus) = True Then
      Return tableStatus.IsIncludedRow(item)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Determines whether a given <paramref name="item"/> is included as element.
  ''' An item is considered "included as element" when it does not have Excluded classification or has Included classification.
  ''' </summary>
  ''' <param name="item">rowview to determine</param>
  ''' <returns>true if included, false otherwise</returns>
  Public Function IsRowViewIncludedAsElement(ByVal item As DataModelView.RowView) As Boolean
    Dim tableStatus As TableViewIncludeStatus = Nothing
    If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Table.Key.Value, tableStatus) = True Then
      Return tableStatus.IsIncludedElementRow(item)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Determines whether <paramref name="item"/> is included as element.
  ''' Item is included as element when it does not have Excluded classification or has Included classification.
  ''' </summary>
  ''' <param name="item">row to determine</param>
  ''' <returns>true if <paramref name="item"/> is included as element, false otherwise</returns>
  Friend Function IsRowViewIncludedAsElement(ByVal item As DataModel.Row) As Boolean
    ' Takes a model row instead of a row view, for callers that do not hold a view row.
    Dim tableStatus As TableViewIncludeStatus = Nothing

    If Me._tableIncludeExcludeStatusDictionary.TryGetValue(
      item.Table.Key.Value, tableStatus) = True Then

      Return tableStatus.IsIncludedElementRow(item)

    End If

    Return False
  End Function

  ''' <summary>
  ''' <para>Determines whether a given <paramref name="item"/> is included as container.</para>
  ''' <para>An item is considered "included as container" when its grouped ancestor 
  ''' container row view in the same dimension does not have Excluded classification, or has Included classification.</para>
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>Returns True if the item is included as a container, False otherwise.</returns>
  Public Function IsRowViewIncludedAsContainer(ByVal item As DataModelView.RowView) As Boolean
    Dim tableStatus As TableViewIncludeStatus = Nothing
    If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Table.Key.Value, tableStatus) = True Then
      Return tableStatus.IsIncludedContainerRow(item)
    End If
    Return False
  End Function

  ''' <summary>
  ''' <para>Determines whether a given <paramref name="item"/> is included as model.</para>
  ''' <para>An item is considered "included as model" when its top-level ancestor model row view
  ''' in the same dimension does not have Excluded classification, or has Included classification.</para>
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>Returns True if the item is included as model, False otherwise.</returns>
  Public Function IsRowViewIncludedAsModel(ByVal item As RowView) As Boolean
    Dim tableStatus As TableViewIncludeStatus = Nothing
    If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Table.Key.Value, tableStatus) = True Then
      Return tableStatus.IsIncludedModelRow(item)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Determines whether a given <paramref name="item"/> is included as distribution port.
  ''' An item is considered "included as distribution port" when the distribution port has at least one connected/related element 
  ''' for which <see cref="Belritro.Simplebim.Editor.Core.Common.IncludeExcludeEngine.IsRowViewIncludedAsElement(RowView)">
  ''' IsRowViewIncludedAsElement(item)</see> returns True.
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>Returns True if the item is included as distribution port, False otherwise.</returns>
  Public Function IsDistributionPortRowViewIncluded(item As RowView) As Boolean
    ' Any failure while resolving the jump identity, the related-element column or the related
    ' rows is reported as not included.
    Try

      ' Only rows of tables that carry the distribution port identity can be included as ports.
      If item.Table.Identities.Contains(Me.DistributionPortIdentity) = False Then
        Return False
      Else
        ' get path content of jump attribute
        Dim jumpContentIdentity As IdentityBase = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.GetJumpAttributeIdentity(
          ifc4schema.IfcDistributionPortTypeEnum.SOURCEANDSINK.ToString,
          ifc4schema.IfcDistributionPortTypeEnum.SINK.ToString,
          ifc4schema.IfcDistributionPortTypeEnum.SOURCE.ToString,
          Me.Cube
          )

        ' column of related element
        Dim jumpColumn As ColumnBase = item.Table.ModelTable.Columns(jumpContentIdentity.Key)

        ' The port counts as included when at least one related element is included as an
        ' element.
        Return IncludeExcludeHelper.DistributionPortHasIncludedRelatedElement(
          item.ModelRow, jumpColumn, Me
        )

      End If

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Determines whether a given <paramref name="item"/> is excluded.
  ''' An item is considered "excluded" when it has Excluded classification or does not have Included classification.
  ''' </summary>
  ''' <param name="item">rowview to determine</param>
  ''' <returns>true if excluded, false otherwise</returns>
  Public Function IsRowViewExcluded(ByVal item As DataModelView.RowView) As Boolean
    ' This is the exact negation of IsRowViewIncluded, so it inherits that method's result for
    ' tables with no status entry.
    Return Me.IsRowViewIncluded(item) = False
  End Function

  ''' <summary>
  ''' Determines whether a given <paramref name="item"/> is excluded as element.
  ''' An item is considered "excluded as element" when it has Excluded classification or does not have Included classification.
  ''' </summary>
  ''' <param name="item">rowview to determine</param>
  ''' <returns>true if excluded, false otherwise</returns>
  Public Function IsRowViewExcludedAsElement(ByVal item As DataModelView.RowView) As Boolean
    Return Me.IsRowViewIncludedAsElement(item) = False
  End Function

  ''' <summary>
  ''' Determines whether the given <paramref name="item"/> is excluded as container.
  ''' An item is considered "excluded as container" when its grouped ancestor container row view
  ''' in the same dimension has Excluded classification or does not have Included classification.
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>True if the item is excluded as a container, false otherwise.</returns>
  Public Function IsRowViewExcludedAsContainer(ByVal item As DataModelView.RowView) As Boolean
    Return Me.IsRowViewIncludedAsContainer(item) = False
  End Function

  ''' <summary>
  ''' <para>Determines whether the given <paramref name="item"/> is excluded as model.</para>
  ''' <para>An item is considered "excluded as model" when its top-level ancestor model row view
  ''' in the same dimension has Excluded classification or does not have Included classification.</para>
  ''' </summary>
  ''' <param name="item">row view to determine</param>
  ''' <returns>Returns True if the item is excluded, False otherwise.</returns>
  Public Function IsRowViewExcludedAsModel(ByVal item As DataModelView.RowView) As Boolean
    Return Me.IsRowViewIncludedAsModel(item) = False
  End Function

  ''' <summary>
  ''' A row counts as an element only when it has reference geometry, whatever its
  ''' classifications.
  ''' </summary>
  Public Function IsElementRow(ByVal item As DataModelView.RowView) As Boolean
    Return item.HasReferenceGeometry = True
  End Function
  ''' <summary>
  ''' If any row in the view has Included, only rows with Included count, and Excluded is ignored.
  ''' With no Included rows anywhere, every row counts unless it has Excluded. For example, if 2
  ''' of 10 rows have Included, the other 8 are not included even without Excluded.
  ''' </summary>
  Private Function ResolveIsIncludedElementRow(ByVal item As DataModelView.RowView) As Boolean
    If ModelViewHasRowsWithIncludedClassification = False Then
      If ModelViewHasRowsWithExcludedClassification = False Then
        Return True
      Else
        Return item.Table.RowClassifications.HasClassification(ExcludedClassificationKey, item) = False
      End If
    Else
      Return item.Table.RowClassifications.HasClassification(IncludedClassificationKey, item)
    End If

  End Function

#End Region

#Region "Get Included RowView"

  ''' <summary>
  ''' Keeps the input order. This overload checks inclusion only. It does not drop rows that are
  ''' filtered out.
  ''' </summary>
  Public Function GetIncludedRowViews(ByVal items As IEnumerable(Of DataModelView.RowView)) As DataModelView.RowViewCollection
    Dim includedRowViews As RowViewCollection = New DataModelView.RowViewCollection

    For Each currentRowView As DataModelView.RowView In items
      If Me.IsRowViewIncluded(currentRowView) = True Then
        includedRowViews.Add(currentRowView)
      End If
    Next

    Return includedRowViews
  End Function

  Public Function GetIncludedRowViews(ByVal items As IEnumerable(Of DataModel.Row)) As DataModelView.RowViewCollection
    ' Rows are first mapped to their filtered-in row views, so rows filtered out of the view are
    ' dropped before the inclusion check.
    Dim includedRowViews As DataModelView.RowViewCollection =
      Me._modelView.GetFilteredInRowCollection(items)
    Return Me.GetIncludedRowViews(includedRowViews)
  End Function

#End Region

#Region "Column View As Filtered In And Include"

  ''' <summary>
  ''' Determines whether a given DataModel.CellValue <paramref name="value"/> of a DataModel.ColumnView <paramref name="col"/> is filtered in and included in the DataModelView.
  ''' </summary>
  ''' <param name="col">column view</param>
  ''' <param name="value">cell value</param>
  ''' <returns>True if a given <paramref name="col"/> is filtered in and included, false if not</returns>
  ''' <remarks>Cell value of a filtered in and included base row view is
  ''' filtered in and included if ANY row of the given cell value is included.</remarks>
  Public Function IsValueIncluded(ByVal col As DataModelView.ColumnView, ByVal value As DataModel.CellValueBase) As Boolean
    ' The column must itself be included before any of its values can be.
    If Me.IsColumnViewIncluded(col) = True Then
      Return Me.IsValueRowsIncluded(col, value)
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Determines whether rows of a given DataModel.CellValue <paramref name="value"/> of a DataModel.ColumnView <paramref name="col"/> 
  ''' are filtered in and included in the DataModelView.
  ''' </summary>
  ''' <param name="col">column view</param>
  ''' <param name="value">cell value</param>
  ''' <returns>True if a given <paramref name="col"/> is filtered in and included, false if not</returns>
  ''' <remarks>Cell value of a filtered in and included base row view is
  ''' filtered in and included if ANY row of the given cell value is included.</remarks>
  Public Function IsValueRowsIncluded(ByVal col As DataModelView.ColumnView, ByVal value As DataModel.CellValueBase) As Boolean
    Dim index As ColumnViewIndexBase = col.GetIndex(False)

    Dim rowCollection As RowViewCollection

    ' Nothing stands for an empty cell, so the rows with an empty value are checked instead.
    If value Is Nothing Then
      rowCollection = index.GetEmptyValueFilteredInRows()
    Else
      rowCollection = index.GetFilteredInRowsForCellValue(value)
    End If

    For Each currentRow As DataModelView.RowView In rowCollection
      ' One included row is enough to mark the whole value as included, and the loop stops
      ' there.
      If Me.IsRowViewIncluded(currentRow) = True Then Return True
    Next

    Return False
  End Function

  ''' <summary>
  ''' Determines whether a given DataModel.CellValue <paramref name="value"/> of a DataModel.RowViewGroupColumn <paramref name="col"/> 
  ''' of a DataModel.RowViewGroup <paramref name="group"/> is filtered in and included in the DataModelView.
  ''' </summary>
  ''' <param name="group">row group</param>
  ''' <param name="col">column group</param>
  ''' <param name="value">cell value</param>
  ''' <returns>True if a given <paramref name="col"/> is filtered in and included, false if not</returns>
  ''' <remarks>Cell value is filtered in and included if the group has at least one
  ''' filtered in row for the given cell value.</remarks>
  Public Function IsValueIncluded(ByVal group As DataModelView.RowViewGroup, ByVal col As DataModelView.RowViewGroupColumn, ByVal value As DataModel.CellValueBase) As Boolean
    ' Unlike the column-view overload, this one does not check row classifications. Any
    ' filtered-in row in the group with the value is enough.
    Dim groupIndex As RowViewGroupColumnValueIndex
    Dim rowCollection As RowViewCollection

    groupIndex = group.GetFilteredInColumnValueIndex(col)

    If value Is Nothing Then
      rowCollection = groupIndex.EmptyValueRows
    Else
      rowCollection = groupIndex.GetRowsForCellValue(value)
    End If

    ' An empty value with no empty rows in the group, or a value absent from the group, gives
    ' False.
    Return rowCollection.Count > 0
  End Function

  ''' <summary>
  ''' Retrieves included row views for a given DataModel.CellValue <paramref name="value"/> of a column view <paramref name="col"/>.
  ''' </summary>
  ''' <param name="col">column view</param>
  ''' <param name="value">cell value</param>
  ''' <returns>Collection of included RowViews of a DataModel.CellValue <paramref name="value"/> of a DataModel.ColumnView <paramref name="col"/></returns>
  Public Function GetIncludedRowViewsForValue(ByVal col As DataModelView.ColumnView, ByVal value As DataModel.CellValueBase) As DataModelView.RowViewCollection
    ' When the column is not included, the result is an empty collection, never Nothing.
    Dim includedRowViews As RowViewCollection = New RowViewCollection

    If Me.IsColumnViewIncluded(col) = True Then
      Dim rowCollection As RowViewCollection
      Dim index As ColumnViewIndexBase = col.GetIndex(False)

      ' Nothing selects the rows whose cell is empty, the same as in IsValueRowsIncluded.
      If value Is Nothing Then
        rowCollection = index.GetEmptyValueFilteredInRows()
      Else
        rowCollection = index.GetFilteredInRowsForCellValue(value)
      End If

      For Each currentRow As DataModelView.RowView In rowCollection
        If Me.IsRowViewIncluded(currentRow) = True Then
          includedRowViews.Add(currentRow)
        End If
      Next

    End If

    Return includedRowViews
  End Function

#End Region

#Region "Column View As Filtered In And Exclude"

  ''' <summary>
  ''' Determines whether a given DataModel.CellValue <paramref name="value"/> of a DataModel.ColumnView <paramref name="col"/> is filtered in but excluded from the DataModelView.
  ''' </summary>
  ''' <param name="col">column view</param>
  ''' <param name="value">cell value</param>
  ''' <returns>True if a given <paramref name="col"/> is filtered in but excluded, false if not</returns>
  ''' <remarks>Cell value of a filtered in base row view is
  ''' excluded if the column view is not included or ANY row of the given cell value is excluded.</remarks>
  Public Function IsValueExcluded(ByVal col As DataModelView.ColumnView, ByVal value As DataModel.CellValueBase) As Boolean
    ' This is not the negation of IsValueIncluded. With a value held by one included row and one
    ' excluded row, both methods return True. A value with no filtered-in rows returns False
    ' from both.
    If Me.IsColumnViewIncluded(col) = False Then Return True

    Dim index As ColumnViewIndexBase = col.GetIndex(False)

    Dim rowCollection As RowViewCollection

    If value Is Nothing Then
      rowCollection = index.GetEmptyValueFilteredInRows()
    Else
      rowCollection = index.GetFilteredInRowsForCellValue(value)
    End If

    For Each currentRow As DataModelView.RowView In rowCollection
      ' One excluded row is enough to mark the whole value as excluded.
      If Me.IsRowViewExcluded(currentRow) = True Then Return True
    Next

    Return False
  End Function

#End Region

#End Region

#End Region

End Class
