Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinListView

Namespace BuildingObjectImport
Partial Class ObjectClassImportForm

    ''' <summary>
    ''' How much the dialog offers: Extended also lets the object-class tabs and the space-boundary
    ''' check box follow the object-class controls.
    ''' </summary>
    Public Enum DialogMode
        Standard
        Extended
    End Enum

    ''' <summary>
    ''' What the user chose. Cancel until Import is pressed.
    ''' </summary>
    Public Enum FilterCriteria
        Cancel
        AllObjects
        SelectedObjects
        SelectedObjectsAndStoreys
    End Enum

    ''' <summary>
    ''' The list a drag began in. None until a drag starts, so no drop is accepted before then.
    ''' </summary>
    Private Enum DragSource
        None
        ObjectClassesOut
        ObjectClassesIn
        BuildingStoreysOut
        BuildingStoreysIn
    End Enum

    Public Sub New()
        InitializeComponent()
        _dragStartPoint = New Point(-1, -1)
        _filterCriteria = FilterCriteria.Cancel
        _selectedObjectClasses = New List(Of String)
        _selectedBuildingStoreys = New List(Of String)
    End Sub

    Public Sub SetDialogMode(mode As DialogMode)
        _enableObjectClassTabs = (mode = DialogMode.Extended)
        _enableSpaceBoundaries = (mode = DialogMode.Extended)
        SetObjectClassControlsEnabled(uosFiltered.CheckedIndex >= 0)
    End Sub

    ''' <summary>
    ''' Checks the import option whose value or text is the given name; the other options are
    ''' cleared.
    ''' </summary>
    Public Sub SelectFilter(filterName As String)
        _lastFilterText = filterName
        For Each optionSet As UltraOptionSet In {uosFull, uosFiltered, uosPeek}
            optionSet.CheckedIndex = optionSet.Items.ToList().FindIndex(Function(i) String.Equals(CStr(i.DataValue), filterName) OrElse String.Equals(i.DisplayText, filterName))
        Next
    End Sub

    ''' <summary>
    ''' No filter: the full import is checked.
    ''' </summary>
    Public Sub ResetFilter()
        _lastFilterText = Nothing
        uosFull.CheckedIndex = 0
    End Sub

    Public Sub SetObjectClasses(names As List(Of String))
        FillLists(ulvObjectClassesOut, ulvObjectClassesIn, names)
    End Sub

    Public Sub SetBuildingStoreys(names As List(Of String))
        FillLists(ulvBuildingStoreysOut, ulvBuildingStoreysIn, names)
    End Sub

    Public Function GetFilterCriteria() As FilterCriteria
        Return _filterCriteria
    End Function

    Public Function GetSelectedObjectClasses() As List(Of String)
        Return New List(Of String)(_selectedObjectClasses)
    End Function

    Public Function GetSelectedBuildingStoreys() As List(Of String)
        Return New List(Of String)(_selectedBuildingStoreys)
    End Function

    Private Shared Sub FillLists(outList As UltraListView, inList As UltraListView, names As List(Of String))
        inList.Items.Clear()
        outList.Items.Clear()
        For Each name As String In names
            outList.Items.Add(name, name)
        Next
    End Sub

    ''' <summary>
    ''' The full and the filtered import exclude each other; the object-class lists can be used
    ''' only for the filtered one.
    ''' </summary>
    Private Sub OnImportOptionValueChanged(sender As Object, e As EventArgs) Handles uosFull.ValueChanged, uosFiltered.ValueChanged
        If _isUpdating OrElse DirectCast(sender, UltraOptionSet).CheckedIndex < 0 Then Exit Sub
        _isUpdating = True
        If sender Is uosFull Then uosFiltered.CheckedIndex = -1 Else uosFull.CheckedIndex = -1
        _isUpdating = False
        SetObjectClassControlsEnabled(uosFiltered.CheckedIndex >= 0)
    End Sub

    Private Sub OnImportClick(sender As Object, e As EventArgs) Handles ucmdImport.Click
        _selectedObjectClasses = ulvObjectClassesIn.Items.Select(Function(i) i.Text).ToList()
        _selectedBuildingStoreys = ulvBuildingStoreysIn.Items.Select(Function(i) i.Text).ToList()
        If uosFull.CheckedIndex = 0 Then
            _filterCriteria = FilterCriteria.AllObjects
        ElseIf _selectedBuildingStoreys.Count > 0 Then
            _filterCriteria = FilterCriteria.SelectedObjectsAndStoreys
        Else
            _filterCriteria = FilterCriteria.SelectedObjects
        End If
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' A press on a list records where a drag may start; the list's MouseMove handler starts the
    ''' drag once the pointer leaves the drag box around that point.
    ''' </summary>
    Private Sub OnListMouseDown(sender As Object, e As MouseEventArgs) Handles ulvObjectClassesOut.MouseDown, ulvObjectClassesIn.MouseDown, ulvBuildingStoreysOut.MouseDown, ulvBuildingStoreysIn.MouseDown
        If e.Button = MouseButtons.Left Then _dragStartPoint = e.Location
    End Sub

    Private Sub OnListMouseUp(sender As Object, e As MouseEventArgs) Handles ulvObjectClassesOut.MouseUp, ulvObjectClassesIn.MouseUp, ulvBuildingStoreysOut.MouseUp, ulvBuildingStoreysIn.MouseUp
        _dragStartPoint = New Point(-1, -1)
    End Sub

End Class
End Namespace
