' Tracks, for one table view, which in-scope columns and rows count as included, and keeps running
' counts of both so callers need not rescan the dictionaries. The constructor first decides
' whether the table carries the resource classification, then loads column status from the
' included classification and row status from resource membership, reference geometry and the
' model-view-wide classification flags of the parent engine. The Set methods change single flags
' and adjust the counts only when the included state really changes, returning whether anything
' changed. Load and Unload methods keep dictionaries and counts aligned as columns and rows enter
' or leave scope, and SetDisposed releases the references.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Friend Class TableViewIncludeStatus

#Region "private class members"

    ''' <summary>
    ''' Supplies the cube and the model-view-wide flags saying whether any rows carry the included
    ''' or excluded classification.
    ''' </summary>
    Private _parent As IncludeExcludeEngine

    Private _tableView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableView

    ''' <summary>
    ''' Keyed by the integer value of each column key; True marks an included column.
    ''' </summary>
    Private _columnIncludeStatus As Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' Number of True entries in the column dictionary, kept in step by every method that adds,
    ''' removes or flips an entry.
    ''' </summary>
    Private _includedColumnCount As Integer

    ''' <summary>
    ''' Keyed by the integer value of each row key; every in-scope row gets an entry on load,
    ''' included or not.
    ''' </summary>
    Private _rowIncludeStatus As Dictionary(Of Integer, RowViewIncludeStatus)

    Private _includedRowCount As Integer

    Private _containsColumn As ColumnView

    ''' <summary>
    ''' True only when the cube defines the resource classification and the model view applies it to
    ''' this table; it makes every row start included as a resource.
    ''' </summary>
    Private _isResourceTable As Boolean

    Private _disposed As Boolean

#End Region

#Region "constructor"

    Friend Sub New(ByVal parent As IncludeExcludeEngine, ByVal tableView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableView)
        Me._parent = parent
        Me._tableView = tableView

        ' get column <containsResource> of resource table to determine if row key is resource key
        ' if row key is resource key, resource rows will automatically be set included
        Me._containsColumn = tableView.InScopeColumns(ResourceTable.ContainsResource)
        ' The cube lookup can yield Nothing, and OrElse then skips the HasClassification call so
        ' Nothing is never passed to it.
        Dim classification As ClassificationBase = _tableView.Cube.Classifications(ResourceTable.ClassificationName)
        If classification Is Nothing OrElse _tableView.ModelView.TableClassifications.HasClassification(classification, Me._tableView) = False Then
            _isResourceTable = False
        Else
            _isResourceTable = True
        End If

        ' LoadRows must run after _isResourceTable is set, because LoadRow reads it for every row.
        Me.LoadColumns()
        Me.LoadRows()
    End Sub

#End Region

#Region "public methods"

    Friend ReadOnly Property TableView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableView
        Get
            Return Me._tableView
        End Get
    End Property

#Region "private methods"

    ' loads the inscope columns into the column include status dictionary
#Region "columns"
    ''' <summary>
    ''' Rebuilds the column state from scratch; the count is reset so that a reload does not add to
    ''' an old total.
    ''' </summary>
    Friend Sub LoadColumns()
        If True Then
            Me._columnIncludeStatus = New Dictionary(Of Integer, Boolean)(Me._tableView.InScopeColumns.Count)
            Me._includedColumnCount = 0
        End If
        For Each cv As ColumnView In Me._tableView.InScopeColumns
            Me.LoadColumn(cv)
        Next
    End Sub
    ''' <summary>
    ''' A key that is not among the in-scope columns is ignored without error.
    ''' </summary>
    Friend Sub LoadColumn(ByVal ck As ColumnKey)
        Dim cv As ColumnView = Nothing
        If Me._tableView.InScopeColumns.TryGetColumn(ck, cv) = True Then
            Me.LoadColumn(cv)
        End If
    End Sub

    ' loads a particular column into the column include status dictionary
    Friend Sub LoadColumn(ByVal cv As ColumnView)
        ' Dictionary.Add throws on a duplicate key, so a column already loaded must be unloaded
        ' before it is loaded again.
        If Me._tableView.ColumnClassifications.HasClassification(IncludeExcludeEngine.IncludedClassification(Me._parent.Cube), cv) = False Then
            Me._columnIncludeStatus.Add(cv.Key.Value, False)
        Else
            Me._columnIncludeStatus.Add(cv.Key.Value, True)
            Me._includedColumnCount += 1
        End If
    End Sub

    ' unloads a particular column from the column include status dictionary
    Friend Sub UnloadColumn(ByVal key As ColumnKey)
        Dim includeValue As Boolean
        ' The count drops only if the removed column was included; removing a key that is absent
        ' leaves both dictionary and count unchanged.
        If Me._columnIncludeStatus.TryGetValue(key.Value, includeValue) AndAlso includeValue Then
            Me._includedColumnCount -= 1
        End If
        Me._columnIncludeStatus.Remove(key.Value)
    End Sub

    ''' <summary>
    ''' Returns True only when the stored flag actually changed. For example, with 3 included
    ''' columns, setting an excluded column to True stores True, raises the count to 4 and returns
    ''' True; an unknown column or an unchanged value returns False and leaves the count alone.
    ''' </summary>
    Friend Function SetIsIncludedColumn(ByVal item As ColumnView, ByVal isIncluded As Boolean) As Boolean
        Dim includeValue As Boolean
        Dim keyValue As Integer
        Dim key As ColumnKey = item.Key
        keyValue = key.Value
        If Me._columnIncludeStatus.TryGetValue(keyValue, includeValue) Then
            If includeValue <> isIncluded Then
                Me._columnIncludeStatus(keyValue) = isIncluded
                If isIncluded Then
                    Me._includedColumnCount += 1
                Else
                    Me._includedColumnCount -= 1
                End If
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Columns never loaded report as not included.
    ''' </summary>
    Friend Function IsIncludedColumn(ByVal item As ColumnView) As Boolean
        Dim includeValue As Boolean
        If Me._columnIncludeStatus.TryGetValue(item.Key.Value, includeValue) Then
            Return includeValue
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts every loaded column, included or not.
    ''' </summary>
    Friend ReadOnly Property ColumnCount As Integer
        Get
            Return Me._columnIncludeStatus.Count
        End Get
    End Property

    Friend ReadOnly Property IncludedColumnCount As Integer
        Get
            Return Me._includedColumnCount
        End Get
    End Property
#End Region

#Region "rows"
    ''' <summary>
    ''' Like LoadColumns, rebuilds the row dictionary and resets the included count before reloading
    ''' every in-scope row.
    ''' </summary>
    Friend Sub LoadRows()

        If True Then
            Me._rowIncludeStatus = New Dictionary(Of Integer, RowViewIncludeStatus)(Me._tableView.InScopeRows.Count)
        End If
        Me._includedRowCount = 0
        For Each rv As RowView In Me._tableView.InScopeRows
            Me.LoadRow(rv)
        Next
    End Sub

    ' loads a particular row into the row include status dictionary

    Friend Sub LoadRow(ByVal rk As RowKey)
        Dim rv As RowView = Nothing
        ' A key not found among the in-scope rows is ignored.
        If Me._tableView.InScopeRows.TryGetRow(rk, rv) = True Then
            Me.LoadRow(rv)
        End If
    End Sub

    Friend Sub LoadRow(ByVal rv As RowView)

        ' Rows of a resource table skip all geometry and classification checks, and the included
        ' count is raised for each one.
        If Me._isResourceTable = True Then
            ' resource rows are automatically set included
            Dim status As New RowViewIncludeStatus(False, False)
            status.IsIncludedAsResource = True
            _rowIncludeStatus.Add(rv.Key.Value, status)
            Me.IncrementIncludedRowCount()
        Else
            ' all other rows are excluded, unless they have geometry
            If rv.ModelRow.HasReferenceGeometry Then
                ' The included classification takes precedence: when any row in the model view
                ' carries it, the excluded classification is never consulted. For example, a
                ' geometry row lacking the included classification is excluded even if it also
                ' lacks the excluded one.
                If Me._parent.ModelViewHasRowsWithIncludedClassification = True Then
                    If Me._tableView.RowClassifications.HasClassification(IncludeExcludeEngine.IncludedClassification(Me._parent.Cube), rv) = True Then
                        ' rows with geometry are included, if having the included classification
                        Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(True, False))
                        Me.IncrementIncludedRowCount()
                    Else
                        ' rows with geometry are excluded, if not having the included classification
                        Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(False, False))
                    End If
                ElseIf Me._parent.ModelViewHasRowsWithExcludedClassification = True Then
                    ' Reached only when no row in the model view has the included classification;
                    ' then geometry rows are included unless they carry the excluded
                    ' classification.
                    If Me._tableView.RowClassifications.HasClassification(IncludeExcludeEngine.ExcludedClassification(Me._parent.Cube), rv) = True Then
                        ' rows with geometry are excluded, if having the excluded classification
                        Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(False, False))
                    Else
                        Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(True, False))
                        Me.IncrementIncludedRowCount()
                    End If
                Else
                    ' rows with geometry are always included in all other cases (no inclusive and no exclusive classifications present in model view)
                    Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(True, False))
                    Me.IncrementIncludedRowCount()
                End If
            Else
                ' Rows without reference geometry start excluded and add nothing to the count.
                Me._rowIncludeStatus.Add(rv.Key.Value, New RowViewIncludeStatus(False, False))
            End If
        End If
    End Sub

    ' unloads a particular row from the row include status dictionary
    Friend Sub UnloadRow(ByVal rowKey As RowKey)
        Dim foundRowStatus As RowViewIncludeStatus
        ' A row key that was never loaded leaves the dictionary and count untouched.
        If _rowIncludeStatus.ContainsKey(rowKey.Value) Then
            foundRowStatus = Me._rowIncludeStatus(rowKey.Value)
            If foundRowStatus.IsIncluded Then
                Me.DecrementIncludedRowCount()
            End If
            Me._rowIncludeStatus.Remove(rowKey.Value)
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Compares only the element flag to decide whether anything changed, but moves the included
    ''' count only when the row's overall IsIncluded value reads differently before and after. The
    ''' method can therefore return True while the count stays the same.
    ''' </summary>
    Friend Function SetIsIncludedElementRow(ByVal item As RowView, ByVal isIncludedAsElement As Boolean) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        Dim keyValue As Integer = item.Key.Value
        If Me._rowIncludeStatus.TryGetValue(keyValue, foundRowStatus) = False Then
            Return False
        End If
        If foundRowStatus.IsIncludedAsElement = isIncludedAsElement Then
            Return False
        End If
        Dim prevState As Boolean = foundRowStatus.IsIncluded
        foundRowStatus.IsIncludedAsElement = isIncludedAsElement
        If foundRowStatus.IsIncluded <> prevState Then
            If foundRowStatus.IsIncluded Then
                Me.IncrementIncludedRowCount()
            Else
                Me.DecrementIncludedRowCount()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same pattern as SetIsIncludedElementRow, applied to the container flag.
    ''' </summary>
    Friend Function SetIsIncludedContainerRow(ByVal item As RowView, ByVal isIncludedAsContainer As Boolean) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        Dim keyValue As Integer

        keyValue = item.Key.Value
        If Me._rowIncludeStatus.TryGetValue(keyValue, foundRowStatus) = False Then
            Return False
        End If
        If foundRowStatus.IsIncludedAsContainer = isIncludedAsContainer Then
            Return False
        End If
        Dim prevState As Boolean = foundRowStatus.IsIncluded
        foundRowStatus.IsIncludedAsContainer = isIncludedAsContainer
        If foundRowStatus.IsIncluded <> prevState Then
            If foundRowStatus.IsIncluded Then
                Me.IncrementIncludedRowCount()
            Else
                Me.DecrementIncludedRowCount()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same pattern as SetIsIncludedElementRow, applied to the model flag.
    ''' </summary>
    Friend Function SetIsIncludedModelRow(ByVal item As RowView, ByVal isIncludedAsModel As Boolean) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        Dim keyValue As Integer
        Dim prevState As Boolean
        keyValue = item.Key.Value
        If Me._rowIncludeStatus.TryGetValue(keyValue, foundRowStatus) = False Then
            Return False
        End If
        If foundRowStatus.IsIncludedAsModel = isIncludedAsModel Then
            Return False
        End If
        prevState = foundRowStatus.IsIncluded
        foundRowStatus.IsIncludedAsModel = isIncludedAsModel
        If foundRowStatus.IsIncluded <> prevState Then
            If foundRowStatus.IsIncluded Then
                Me.IncrementIncludedRowCount()
            Else
                Me.DecrementIncludedRowCount()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rows never loaded report as not included.
    ''' </summary>
    Friend Function IsIncludedRow(ByVal item As RowView) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        If Me._rowIncludeStatus.TryGetValue(item.Key.Value, foundRowStatus) = True Then
            Return foundRowStatus.IsIncluded
        Else
            Return False
        End If
    End Function

    Friend Function IsIncludedElementRow(ByVal item As RowView) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        If Me._rowIncludeStatus.TryGetValue(item.KeyValue, foundRowStatus) = True Then
            Return foundRowStatus.IsIncludedAsElement
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes a model row instead of a row view and looks it up by its KeyValue in the same
    ''' dictionary.
    ''' </summary>
    Friend Function IsIncludedElementRow(ByVal item As Row) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        If Me._rowIncludeStatus.TryGetValue(item.KeyValue, foundRowStatus) = True Then
            Return foundRowStatus.IsIncludedAsElement
        Else
            Return False
        End If
    End Function

    Friend Function IsIncludedContainerRow(ByVal item As RowView) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        If Me._rowIncludeStatus.TryGetValue(item.Key.Value, foundRowStatus) = True Then
            Return foundRowStatus.IsIncludedAsContainer
        Else
            Return False
        End If
    End Function

    Friend Function IsIncludedModelRow(ByVal item As RowView) As Boolean
        Dim foundRowStatus As RowViewIncludeStatus = Nothing
        If Me._rowIncludeStatus.TryGetValue(item.Key.Value, foundRowStatus) = True Then
            Return foundRowStatus.IsIncludedAsModel
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts every loaded row, included or not.
    ''' </summary>
    Friend ReadOnly Property RowCount As Integer
        Get
            Return Me._rowIncludeStatus.Count
        End Get
    End Property

    Friend ReadOnly Property HasIncludedRows As Boolean
        Get
            ' Relies on the running count, so it is only right while every change goes through the
            ' methods of this class.
            Return (Me._includedRowCount > 0)
        End Get
    End Property


    Friend ReadOnly Property IncludedRowCount As Integer
        Get
            Return Me._includedRowCount
        End Get
    End Property

    Private Sub IncrementIncludedRowCount()
        Me._includedRowCount += 1
    End Sub

    Private Sub DecrementIncludedRowCount()
        Me._includedRowCount -= 1
    End Sub

    ''' <summary>
    ''' Builds a new collection on every read by scanning all loaded rows, in dictionary enumeration
    ''' order.
    ''' </summary>
    Friend ReadOnly Property GetIncludedRows As DataModelView.RowViewReadOnlyCollection
        Get
            Dim result As New RowViewCollection()
            For Each entry As KeyValuePair(Of Integer, RowViewIncludeStatus) In _rowIncludeStatus
                If entry.Value.IsIncluded Then
                    ' Looks each included key up again among the in-scope rows, so an entry must
                    ' be unloaded when its row leaves scope.
                    result.Add(Me._tableView.InScopeRows(New RowKey(entry.Key)))
                End If

            Next
            Return result.AsReadOnly()
        End Get
    End Property


#End Region

#End Region

#End Region

#Region "destructor"

    ''' <summary>
    ''' The second block runs on every call, since _disposed is already True after the first; any
    ''' later use of other members finds the dictionaries and table view set to Nothing.
    ''' </summary>
    Friend Sub SetDisposed()
        If Not _disposed Then
            _disposed = True
            _parent = Nothing
        End If
        If _disposed = True Then
            _tableView = Nothing
            _columnIncludeStatus = Nothing
            _rowIncludeStatus = Nothing
        End If
    End Sub

#End Region
End Class

''' <summary>
''' The resource table keys TableViewIncludeStatus reads, joined to the data cube library's: the resource
''' table classification and the contains column.
''' </summary>
Friend Class ResourceTable
    Public Const ClassificationName As String = Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_RESOURCE
    Public Const ContainsResource As String = Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_CONTAINS
End Class
