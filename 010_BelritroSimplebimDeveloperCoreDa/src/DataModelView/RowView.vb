' Wraps a model Row for display in a table view, keeping only the integer keys of the row and its
' table plus the owning TableView, so the Row is looked up again through the table view on each
' access. Appearance is resolved by walking four levels in a fixed order: this row view's own
' override, the table view, the model view, and finally the model row. The walk stops once the
' appearance info defines everything. Public Set/Remove override methods change state through
' Friend internal methods and notify the model view only when something actually changed.
' Equality, hashing and ordering use the row key value alone. After Dispose, members that go
' through Table or call CheckIsDisposed throw ObjectDisposedException, while the key-based members
' keep working from the stored integers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Represents a row in the data view.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class RowView
        Implements IWithOnOffAppearance3D, IWithOnOffAppearance2D, IWithAppearance3DNodes, IWithAppearance2DNodes, IComparable(Of RowView)
#Region "Constructors (1)"

        ''' <summary>
        ''' Only the row and table key values are kept, not the Row itself, so ModelRow must find
        ''' the row again in Table.ModelTable by key. That is why the third assertion requires the
        ''' view to be the view of the row's own table: otherwise the lookup would search the wrong
        ''' table.
        ''' </summary>
        Public Sub New(ByVal parentTableView As TableView, ByVal modelRow As Row)
            Debug.Assert(Not parentTableView Is Nothing, "TableView cannot be nothing.")
            Debug.Assert(Not modelRow Is Nothing, "Row cannot be nothing.")
            Debug.Assert(parentTableView.ModelTable Is modelRow.Table, "parentTableView has to be the actual view of modelRow.Table.")
            Me._tableView = parentTableView
            Me._rowKeyValue = modelRow.KeyValue
            ' Copied here so that TableKey, TableKeyValue and Reference can still answer after
            ' Dispose has cleared _tableView.
            Me._tableKeyValue = parentTableView.KeyValue
            ' 3D and 2D appearance both start enabled.
            Me._appearance3DEnabled = True
            ' Both flags start True, so a new row view's own overrides take part in resolution
            ' until a caller switches them off.
            Me._appearance2DEnabled = True
        End Sub

#End Region 'Constructors

#Region "Properties (3)"

        ''' <summary>
        ''' Most members reach the table view, model view and model row through this property, so
        ''' they all inherit its ObjectDisposedException check.
        ''' </summary>
        Public ReadOnly Property Table() As TableView
            Get
                CheckIsDisposed()
                Return Me._tableView
            End Get
        End Property
        Private _tableView As TableView

        ''' <summary>
        ''' Gets the model row which backs this view row.
        ''' </summary>
        ''' <value>
        ''' The model row which backs this view row.
        ''' </value>
        ''' <remarks></remarks>
        Public ReadOnly Property ModelRow() As Row
            Get
                CheckIsDisposed()
                ' Resolved on every access rather than cached, so callers always get whatever row
                ' the model table currently holds under this key value.
                Return Me.Table.ModelTable.Rows(Me._rowKeyValue)
            End Get
        End Property

#Region "Key (3)"

        Friend ReadOnly Property TableName() As String
            Get
                ' Goes through Table, so it throws ObjectDisposedException once the instance is
                ' disposed.
                Return Me.Table.Name
            End Get
        End Property
        ''' <summary>
        ''' Gets the primary key value.
        ''' </summary>
        ''' <value>
        ''' The primary key value.
        ''' </value>
        ''' <remarks></remarks>
        Public ReadOnly Property KeyValue() As Integer
            Get
                Return Me._rowKeyValue
            End Get
        End Property
        Private ReadOnly _rowKeyValue As Integer
        ''' <summary>
        ''' Gets the primary key.
        ''' </summary>
        ''' <value>
        ''' The primary key.
        ''' </value>
        ''' <remarks></remarks>
        Public ReadOnly Property Key() As RowKey
            Get
                ' A new RowKey is built on each call from the readonly key value; like KeyValue it
                ' needs no table view and keeps working after Dispose.
                Return New RowKey(Me._rowKeyValue)
            End Get
        End Property

#Region "Table (1)"

        Public ReadOnly Property TableKey() As TableKey
            Get
                Return New TableKey(Me._tableKeyValue)
            End Get
        End Property
        ''' <summary>
        ''' The table key value to which this view object belongs.
        ''' </summary>
        Public ReadOnly Property TableKeyValue() As Integer
            Get
                Return Me._tableKeyValue
            End Get
        End Property
        ''' <summary>
        ''' The table key value to which this view object belongs.
        ''' </summary>
        Private ReadOnly _tableKeyValue As Integer

#End Region 'Table

#End Region 'Key

        ''' <summary>
        ''' Gets the cell value for the default reference column.
        ''' </summary>
        ''' <value>
        ''' The cell value for the default reference column.
        ''' </value>
        ''' <remarks></remarks>
        Public ReadOnly Property Reference() As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue
            Get
                ' Before disposal the model row supplies the reference. After disposal one is
                ' built from the two stored key values, so this property never needs the cleared
                ' table view.
                If Not Me.IsDisposed Then
                    Return Me.ModelRow.Reference
                Else
                    Return New Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(Me._tableKeyValue, Me._rowKeyValue)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted cell value.
        ''' </summary>
        ''' <value>
        ''' The formatted cell value.
        ''' </value>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String
            Get
                ' With no default column the name is an empty string. Otherwise an Available cell
                ' gives its value's text, and any other status is formatted into the resource
                ' template; for example, a Failed cell yields the template filled with "Failed".
                Dim col = Me._tableView.DefaultColumn
                If Not col Is Nothing Then
                    Dim cell = Me.ModelRow.Cells(col.KeyValue)
                    If cell.Status = CellStatus.Available Then
                        Return cell.Value.ToString
                    Else
                        Return String.Format(My.Resources.RowView_cellStatus_0, cell.Status)
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        ''' <summary>
        ''' Gets the formatted cell value status in case the view row has no cell for TableView.DefaultColumn.
        ''' </summary>
        ''' <value>
        ''' The formatted cell value status.
        ''' </value>
        ''' <remarks>
        ''' Returns <see cref="CellStatus.Failed"/> if the view row has no cell for TableView.DefaultColumn.
        ''' </remarks>
        Public ReadOnly Property NameStatus() As CellStatus
            Get
                Dim col = Me._tableView.DefaultColumn
                ' Reports Failed when the table view has no default column, which is the case
                ' where Name returns an empty string; otherwise it gives the status of the default
                ' column's cell.
                Return If(col Is Nothing,
                    CellStatus.Failed,
                    Me.ModelRow.Cells(col.KeyValue).Status)
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the view row is filtered in.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if the view row is filtered in, <c>false</c> otherwise.
        ''' </value>
        Public ReadOnly Property IsFilteredIn() As Boolean
            Get
                ' The filter decision belongs to the table view; the row view only passes itself
                ' in.
                Return Me._tableView.IsRowFilteredIn(Me)
            End Get
        End Property

        Public ReadOnly Property Cells() As System.Collections.ObjectModel.ReadOnlyCollection(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cell)
            Get
                ' A new list is built on each call, in the order of the table view's filtered-in
                ' columns. Hidden columns are left out, and the returned collection does not
                ' follow later changes to the filter.
                Me.CheckIsDisposed()
                Dim cellList As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cell)()
                For Each col As ColumnView In Me._tableView.FilteredInColumns
                    Dim cell = Me.ModelRow.Cells(col.ModelColumn.Key)
                    cellList.Add(cell)
                Next
                Return cellList.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' The keyed overloads read straight from the model row and ignore the column filter, so
        ''' they can return cells that the parameterless Cells omits.
        ''' </summary>
        Public ReadOnly Property Cells(ByVal key As CellKey) As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cell
            Get
                Me.CheckIsDisposed()
                Return Me.ModelRow.Cells(key)
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal key As ColumnKey) As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cell
            Get
                Me.CheckIsDisposed()
                Return Me.ModelRow.Cells(key)
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal key As IdentityKey) As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Cell
            Get
                Me.CheckIsDisposed()
                Return Me.ModelRow.Cells(key)
            End Get
        End Property

#End Region 'Properties

#Region "3D Reference Geometry (7)"

        Public ReadOnly Property HasReferenceGeometry() As Boolean
            Get
                ' Reaches the row through ModelRow, which goes through Table, so disposal is still
                ' detected there.
                Return Me.ModelRow.HasReferenceGeometry
            End Get
        End Property

        Public ReadOnly Property HasReferenceGeometry3D() As Boolean
            Get
                Me.CheckIsDisposed()
                Return Me.ModelRow.HasReferenceGeometry3D
            End Get
        End Property

        Public ReadOnly Property HasReferenceGeometry2D() As Boolean
            Get
                Me.CheckIsDisposed()
                Return Me.ModelRow.HasReferenceGeometry2D
            End Get
        End Property

#End Region

#Region "3D Appearance (10)"

        Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride
            ' The model view is notified only when the internal setter reports a change, so
            ' setting the same key twice raises a single notification. The single row is wrapped
            ' in a RowViewCollection because the notification takes a collection.
            If Me.SetAppearance3DOverrideInternal(key) Then
                Me.Table.ModelView.OnRowViewAppearance3DOverrideChanged(Me.Appearance3DOverride, New RowViewCollection(Me))
            End If
        End Sub

        Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
            If Me.RemoveAppearance3DOverrideInternal Then
                ' Nothing is passed as the new override to signal that the row view's override was
                ' removed.
                Me.Table.ModelView.OnRowViewAppearance3DOverrideChanged(Nothing, New RowViewCollection(Me))
            End If
        End Sub

        ''' <summary>
        ''' Looks for a color level by level: row view override, table view, model view, model row.
        ''' If this row view's 3D appearance is disabled, colorIsValid comes back False and the
        ''' search ends with False, so inherited colors are hidden as well. When the table view
        ''' reports its color as not valid, the search also stops. For example, with the row view
        ''' enabled, an override defining only transparency and a table view color of red, the
        ''' result is True with red.
        ''' </summary>
        Public Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
            Dim colorIsValid As Boolean
            If Me.RowViewHasAppearance3DOverride(color, colorIsValid) Then
                Return True
            ElseIf Not colorIsValid Then
                Return False
            ElseIf Me.Table.TryGetOwnAppearance3DColor(color, colorIsValid) Then
                Return True
            ElseIf Not colorIsValid Then
                Return False
            ElseIf Me.Table.ModelView.TryGetOwnAppearance3DColor(color) Then
                Return True
            Else
                Return Me.ModelRow.TryGetAppearance3DColor(color)
            End If
        End Function

        ''' <summary>
        ''' Same precedence and early stops as TryGetAppearance3DColor, applied to transparency.
        ''' </summary>
        Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
            Dim transparencyIsValid As Boolean
            If Me.RowViewHasAppearance3DOverride(transparency, transparencyIsValid) Then
                Return True
            ElseIf Not transparencyIsValid Then
                Return False
            ElseIf Me.Table.TryGetOwnAppearance3DTransparency(transparency, transparencyIsValid) Then
                Return True
            ElseIf Not transparencyIsValid Then
                Return False
            ElseIf Me.Table.ModelView.TryGetOwnAppearance3DTransparency(transparency) Then
                Return True
            Else
                Return Me.ModelRow.TryGetAppearance3DTransparency(transparency)
            End If
        End Function

        Public Function GetAppearance3DInfo() As Appearance3DInfo Implements IWithAppearance3D.GetAppearance3DInfo
            Dim info As New Appearance3DInfo()
            Me.ResolveAppearance3DInfo(info)
            Return info
        End Function

        ''' <summary>
        ''' Applies each level's ResolveInfo to the same info, in the order row view, table view,
        ''' model view, model row, and returns as soon as info.DefinesAll is true. Unlike
        ''' TryGetAppearance3DColor, a disabled row view only skips its own override and the walk
        ''' continues to the table view. The model view's override is applied without any enabled
        ''' check.
        ''' </summary>
        Friend Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo)
            If Me.HasAppearance3DOverride AndAlso Me.Appearance3DEnabled Then
                Me.Appearance3DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.HasAppearance3DOverride AndAlso Me.Table.Appearance3DEnabled Then
                Me.Table.Appearance3DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.ModelView.HasAppearance3DOverride Then
                Me.Table.ModelView.Appearance3DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            Me.ModelRow.ResolveAppearance3DInfo(info)
        End Sub
        ''' <summary>
        ''' Explicit interface member that forwards to the Friend method, so interface callers and
        ''' internal callers share one resolution path.
        ''' </summary>
        Private Sub IWithAppearance3D_ResolveAppearance3DInfo(ByRef info As Appearance3DInfo) Implements IWithAppearance3D.ResolveAppearance3DInfo
            Me.ResolveAppearance3DInfo(info)
        End Sub

#Region "Properties (5)"

#Region "State (2)"

        ''' <summary>
        ''' Changing this flag raises no notification; it only affects the next resolution or TryGet
        ''' call.
        ''' </summary>
        Public Property Appearance3DEnabled() As Boolean Implements IWithOnOffAppearance3D.Appearance3DEnabled
            Get
                Return Me._appearance3DEnabled
            End Get
            Set(ByVal value As Boolean)
                Me._appearance3DEnabled = value
            End Set
        End Property
        Private _appearance3DEnabled As Boolean

#End Region 'State

#Region "Structure (3)"

        ''' <summary>
        ''' Always True, because Appearance3DParent always returns either the model row or the table
        ''' view.
        ''' </summary>
        Public ReadOnly Property HasAppearance3DParent() As Boolean Implements IWithAppearance3D.HasAppearance3DParent
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property Appearance3DParent() As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
            Get
                ' The model row becomes the parent only when it has its own 3D override; otherwise
                ' the table view is the parent.
                If Me.ModelRow.HasAppearance3DOverride Then
                    Return Me.ModelRow
                Else
                    Return Me.Table
                End If
            End Get
        End Property

#Region "Override (2)"

        <System.Diagnostics.DebuggerHidden()>
        Public ReadOnly Property HasAppearance3DOverride() As Boolean Implements IWithAppearance3D.HasAppearance3DOverride
            Get
                Return Not Me._appearance3DOverride Is Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance3DOverride() As Appearance3D Implements IWithAppearance3D.Appearance3DOverride
            Get
                Return Me._appearance3DOverride
            End Get
        End Property
        Private _appearance3DOverride As Appearance3D

#End Region 'Override

#End Region 'Structure

#End Region 'Properties

#Region "Methods (3)"

        ''' <summary>
        ''' The key must be non-empty and must name an appearance in the cube's Appearances3D,
        ''' otherwise ArgumentException is thrown before any state changes. The return value tells
        ''' whether the override changed: with "A" set, setting "A" returns False and setting "B"
        ''' returns True.
        ''' </summary>
        Friend Function SetAppearance3DOverrideInternal(ByVal key As String) As Boolean
            Dim appearance As Appearance3D = Nothing
            If String.IsNullOrEmpty(key) Then
                Throw New ArgumentException("", "")
            End If
            If Not Me.Table.ModelView.Model.Cube.Appearances3D.TryGetItem(key, appearance) Then
                Throw New ArgumentException(String.Format("", key), "")
            End If
            If Me.HasAppearance3DOverride Then
                If Me.Appearance3DOverride.Key = key Then
                    Return False
                Else
                    Me._appearance3DOverride = appearance
                    Return True
                End If
            Else
                Me._appearance3DOverride = appearance
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True only if an override was actually cleared, which lets
        ''' RemoveAppearance3DOverride skip the notification when there was nothing to remove.
        ''' </summary>
        Friend Function RemoveAppearance3DOverrideInternal() As Boolean
            If Me._appearance3DOverride Is Nothing Then
                Return False
            Else
                Me._appearance3DOverride = Nothing
                Return True
            End If
        End Function

        ''' <summary>
        ''' colorIsValid reports whether this row view is enabled, so the caller can tell "enabled
        ''' but no color here, keep looking" (False with valid True) apart from "disabled, stop"
        ''' (False with valid False).
        ''' </summary>
        Private Function RowViewHasAppearance3DOverride(ByRef color As System.Drawing.Color, ByRef colorIsValid As Boolean) As Boolean
            If Me.Appearance3DEnabled Then
                colorIsValid = True
                If Me.HasAppearance3DOverride AndAlso Me.Appearance3DOverride.DefinesColor Then
                    color = Me.Appearance3DOverride.Color
                    Return True
                Else
                    Return False
                End If
            Else
                colorIsValid = False
                Return False
            End If
        End Function

        ''' <summary>
        ''' Transparency counterpart of the color helper, with the same meaning for the out flag.
        ''' </summary>
        Private Function RowViewHasAppearance3DOverride(ByRef transparency As Transparency, ByRef transparencyIsValid As Boolean) As Boolean
            If Me.Appearance3DEnabled Then
                transparencyIsValid = True
                If Me.HasAppearance3DOverride AndAlso Me.Appearance3DOverride.DefinesTransparency Then
                    transparency = Me.Appearance3DOverride.Transparency
                    Return True
                Else
                    Return False
                End If
            Else
                transparencyIsValid = False
                Return False
            End If
        End Function


        ''' <summary>
        ''' Starts from an empty info, so the result holds only what the node resolution chain
        ''' supplies.
        ''' </summary>
        Public Function GetAppearance3DNodeInfo(ByVal nodeKey As Geometry3DNodeKey) As Appearance3DInfo Implements IWithAppearance3DNodes.GetAppearance3DNodeInfo
            Dim info As New Appearance3DInfo
            Me.ResolveAppearance3DNodeInfo(nodeKey, info)
            Return info
        End Function

        ''' <summary>
        ''' When enabled, this row view's node-specific override for the key wins; otherwise its
        ''' whole-row override is used. The same table view and model view fallbacks as
        ''' ResolveAppearance3DInfo follow, and the model row's node-level resolution comes last, so
        ''' the model row's own node overrides have the lowest precedence.
        ''' </summary>
        Public Sub ResolveAppearance3DNodeInfo(ByVal nodeKey As Geometry3DNodeKey, ByRef info As Appearance3DInfo) Implements IWithAppearance3DNodes.ResolveAppearance3DNodeInfo
            Dim nodeAppearance As Appearance3D = Nothing
            If Me.Appearance3DEnabled Then
                If Me.HasAppearance3DNodeOverride AndAlso Me.Appearance3DNodeOverride.TryGetValue(nodeKey, nodeAppearance) Then
                    nodeAppearance.ResolveInfo(info)
                ElseIf Me.HasAppearance3DOverride Then
                    nodeAppearance = Me.Appearance3DOverride
                    nodeAppearance.ResolveInfo(info)
                End If
            End If
            If info.DefinesAll Then Return

            If Me.Table.HasAppearance3DOverride AndAlso Me.Table.Appearance3DEnabled Then
                Me.Table.Appearance3DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.ModelView.HasAppearance3DOverride Then
                Me.Table.ModelView.Appearance3DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            Me.ModelRow.ResolveAppearance3DNodeInfo(nodeKey, info)
        End Sub

#End Region 'Methods

#End Region '3D Appearance

#Region "2D Appearance (10)"

        Public Sub SetAppearance2DOverride(ByVal key As String) Implements IWithAppearance2D.SetAppearance2DOverride
            ' Same change-only notification rule as SetAppearance3DOverride, through the model
            ' view's 2D notification.
            If Me.SetAppearance2DOverrideInternal(key) Then
                Me.Table.ModelView.OnRowViewAppearanceOverrideChanged(Me.Appearance2DOverride, New RowViewCollection(Me))
            End If
        End Sub

        Public Sub RemoveAppearance2DOverride() Implements IWithAppearance2D.RemoveAppearance2DOverride
            If Me.RemoveAppearance2DOverrideInternal Then
                ' Nothing as the new override signals removal; this is only reached when an
                ' override was actually cleared.
                Me.Table.ModelView.OnRowViewAppearanceOverrideChanged(Nothing, New RowViewCollection(Me))
            End If
        End Sub

#Region "Properties (5)"

#Region "State (2)"

        ''' <summary>
        ''' As with the 3D flag, setting this raises no notification.
        ''' </summary>
        Public Property Appearance2DEnabled() As Boolean Implements IWithOnOffAppearance2D.Appearance2DEnabled
            Get
                Return Me._appearance2DEnabled
            End Get
            Set(ByVal value As Boolean)
                Me._appearance2DEnabled = value
            End Set
        End Property
        Private _appearance2DEnabled As Boolean

#End Region 'State

#Region "Structure (3)"

        Public ReadOnly Property HasAppearance2DParent() As Boolean Implements IWithAppearance2D.HasAppearance2DParent
            Get
                ' Always True, because Appearance2DParent always returns either the model row or
                ' the table view.
                Return True
            End Get
        End Property
        Public ReadOnly Property Appearance2DParent() As IWithAppearance2D Implements IWithAppearance2D.Appearance2DParent
            Get
                ' The model row is the parent only when it has its own 2D override; otherwise the
                ' table view is.
                If Me.ModelRow.HasAppearance2DOverride Then
                    Return Me.ModelRow
                Else
                    Return Me.Table
                End If
            End Get
        End Property

#Region "Override (2)"

        <System.Diagnostics.DebuggerHidden()>
        Public ReadOnly Property HasAppearance2DOverride() As Boolean
            Get
                Return Not Me._appearance2DOverride Is Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance2DOverride() As Appearance2D
            Get
                Return Me._appearance2DOverride
            End Get
        End Property
        Private _appearance2DOverride As Appearance2D

#End Region 'Override

#End Region 'Structure

#End Region 'Properties

#Region "Methods (6)"

        ''' <summary>
        ''' Same rules as the 3D setter, checked against the cube's Appearances2D: empty or unknown
        ''' keys throw, and the same key again returns False.
        ''' </summary>
        Friend Function SetAppearance2DOverrideInternal(ByVal key As String) As Boolean
            Dim appearance As Appearance2D = Nothing
            If String.IsNullOrEmpty(key) Then
                Throw New ArgumentException("", "")
            End If
            If Not Me.Table.ModelView.Model.Cube.Appearances2D.TryGetItem(key, appearance) Then
                Throw New ArgumentException(String.Format("", key), "")
            End If
            If Me.HasAppearance2DOverride Then
                If Me.Appearance2DOverride.Key = key Then
                    Return False
                Else
                    Me._appearance2DOverride = appearance
                    Return True
                End If
            Else
                Me._appearance2DOverride = appearance
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True only if an override was actually cleared.
        ''' </summary>
        Friend Function RemoveAppearance2DOverrideInternal() As Boolean
            If Me._appearance2DOverride Is Nothing Then
                Return False
            Else
                Me._appearance2DOverride = Nothing
                Return True
            End If
        End Function

        Public Function GetAppearance2DInfo() As Appearance2DInfo Implements IWithAppearance2D.GetAppearance2DInfo
            Dim info As New Appearance2DInfo()
            Me.ResolveAppearance2DInfo(info)
            Return info
        End Function

        ''' <summary>
        ''' Same level order and DefinesAll early exits as the 3D resolution; a disabled row view
        ''' only skips its own 2D override.
        ''' </summary>
        Friend Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo)
            If Me.HasAppearance2DOverride AndAlso Me.Appearance2DEnabled Then
                Me.Appearance2DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.HasAppearance2DOverride AndAlso Me.Table.Appearance2DEnabled Then
                Me.Table.Appearance2DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.ModelView.HasAppearance2DOverride Then
                Me.Table.ModelView.Appearance2DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            Me.ModelRow.ResolveAppearance2DInfo(info)
        End Sub
        Private Sub IWithAppearance2D_ResolveAppearance2DInfo(ByRef info As Appearance2DInfo) Implements IWithAppearance2D.ResolveAppearance2DInfo
            Me.ResolveAppearance2DInfo(info)
        End Sub

#End Region 'Methods

#End Region '2D Appearance

#Region "2D And 3D Node Appearance (5)"

#Region "3D Node (3)"

        Public ReadOnly Property HasAppearance3DNodeOverride() As Boolean Implements IWithAppearance3DNodes.HasAppearance3DNodeOverride
            Get
                ' Tests the field directly, whereas reading Appearance3DNodeOverride creates an
                ' empty container on first access. Code that only wants to check for node
                ' overrides should use this property so it does not create one.
                Return Not Me._appearance3DNodeOverride Is Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance3DNodeOverride() As Appearance3DNodeOverride Implements IWithAppearance3DNodes.Appearance3DNodeOverride
            Get
                ' Created lazily on first read, so callers can add node entries without first
                ' checking HasAppearance3DNodeOverride.
                If Me._appearance3DNodeOverride Is Nothing Then
                    Me._appearance3DNodeOverride = New Appearance3DNodeOverride()
                End If
                Return Me._appearance3DNodeOverride
            End Get
        End Property
        Private _appearance3DNodeOverride As Appearance3DNodeOverride

        Public Function GetAppearance3DInfoCollection() As Appearance3DInfoCollection
            ' The assertion only runs in debug builds; in release builds a disposed instance
            ' reaches Table and throws ObjectDisposedException there.
            Debug.Assert(Not Me.IsDisposed, "Instance is disposed.")
            ' Starts from the whole-row info. Each node in this row view's node override is then
            ' added with its full resolution, followed by the model row's override nodes that are
            ' not yet present. Row view node entries therefore take precedence over model row ones
            ' for the same node.
            Dim d As New Appearance3DInfoCollection(Me.GetAppearance3DInfo())
            If Me.HasAppearance3DNodeOverride Then
                For Each k As Geometry3DNodeKey In Me.Appearance3DNodeOverride
                    d.SetNodeAppearance(k, Me.GetAppearance3DNodeInfo(k))
                Next
            End If
            If Me.ModelRow.HasAppearance3DNodeOverride Then
                For Each k As Geometry3DNodeKey In Me.ModelRow.Appearance3DNodeOverride
                    ' The indexer returns a Boolean here; only nodes for which it is False get the
                    ' model row's node info.
                    If Not d(k) Then
                        d.SetNodeAppearance(k, Me.ModelRow.GetAppearance3DNodeInfo(k))
                    End If
                Next
            End If
            Return d
        End Function

#End Region '3D Node

#Region "2D Node (3)"

        Public ReadOnly Property HasAppearance2DNodeOverride() As Boolean Implements IWithAppearance2DNodes.HasAppearance2DNodeOverride
            Get
                ' Like the 3D check, this tests the field without creating the lazily built
                ' container.
                Return Not Me._appearance2DNodeOverride Is Nothing
            End Get
        End Property
        Public ReadOnly Property Appearance2DNodeOverride() As Appearance2DNodeOverride Implements IWithAppearance2DNodes.Appearance2DNodeOverride
            Get
                If Me._appearance2DNodeOverride Is Nothing Then
                    ' Created on first read, like the 3D node override container.
                    Me._appearance2DNodeOverride = New Appearance2DNodeOverride()
                End If
                Return Me._appearance2DNodeOverride
            End Get
        End Property
        Private _appearance2DNodeOverride As Appearance2DNodeOverride

        Public Function GetAppearance2DNodeInfo(ByVal nodeKey As Geometry2DNodeKey) As Appearance2DInfo Implements IWithAppearance2DNodes.GetAppearance2DNodeInfo
            ' Starts from an empty info that the 2D node resolution chain fills in.
            Dim info As New Appearance2DInfo()
            Me.ResolveAppearance2DNodeInfo(nodeKey, info)
            Return info
        End Function

        ''' <summary>
        ''' 2D counterpart of ResolveAppearance3DNodeInfo, with the same precedence: node override,
        ''' row view override, table view, model view, then the model row's node resolution.
        ''' </summary>
        Public Sub ResolveAppearance2DNodeInfo(ByVal nodeKey As Geometry2DNodeKey, ByRef info As Appearance2DInfo) Implements IWithAppearance2DNodes.ResolveAppearance2DNodeInfo
            Dim nodeAppearance As Appearance2D = Nothing
            If Me.Appearance2DEnabled Then
                If Me.HasAppearance2DNodeOverride AndAlso Me.Appearance2DNodeOverride.TryGetValue(nodeKey, nodeAppearance) Then
                    nodeAppearance.ResolveInfo(info)
                ElseIf Me.HasAppearance2DOverride Then
                    nodeAppearance = Me.Appearance2DOverride
                    nodeAppearance.ResolveInfo(info)
                End If
            End If
            If info.DefinesAll Then Return

            If Me.Table.HasAppearance2DOverride AndAlso Me.Table.Appearance2DEnabled Then
                Me.Table.Appearance2DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            If Me.Table.ModelView.HasAppearance2DOverride Then
                Me.Table.ModelView.Appearance2DOverride.ResolveInfo(info)
            End If
            If info.DefinesAll Then Return

            Me.ModelRow.ResolveAppearance2DNodeInfo(nodeKey, info)
        End Sub

        Public Function GetAppearance2DInfoCollection() As Appearance2DInfoCollection
            Debug.Assert(Not Me.IsDisposed, "Instance is disposed.")
            ' Built the same way as GetAppearance3DInfoCollection: row-level info first, then this
            ' row view's nodes, then model row nodes not already present.
            Dim d As New Appearance2DInfoCollection(Me.GetAppearance2DInfo())
            If Me.HasAppearance2DNodeOverride Then
                For Each k As Geometry2DNodeKey In Me.Appearance2DNodeOverride
                    d.addOrReplaceInfo(k, Me.GetAppearance2DNodeInfo(k))
                Next
            End If
            If Me.ModelRow.HasAppearance2DNodeOverride Then
                For Each k As Geometry2DNodeKey In Me.ModelRow.Appearance2DNodeOverride
                    If Not d(k) Then
                        d.addOrReplaceInfo(k, Me.ModelRow.GetAppearance2DNodeInfo(k))
                    End If
                Next
            End If
            Return d
        End Function

#End Region '2D Node

#End Region '2D And 3D Node Appearance

#Region "Standard Methods (16)"

        Public Overrides Function GetHashCode() As Integer
            ' Hashing and equality depend only on the row key value; the table key and appearance
            ' state play no part, which keeps GetHashCode consistent with Equals.
            Return Me._rowKeyValue.GetHashCode()
        End Function

#Region "Equals (3)"

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is RowView Then
                Return Me.Equals(DirectCast(obj, RowView))
            Else
                Return False
            End If
        End Function
        Public Overloads Function Equals(ByVal obj As RowView) As Boolean
            If Not obj Is Nothing Then
                ' Compares only the row key values, matching GetHashCode.
                Return Me._rowKeyValue.Equals(obj._rowKeyValue)
            Else
                Return False
            End If
        End Function
        Public Overloads Function CompareTo(ByVal other As RowView) As Integer Implements IComparable(Of RowView).CompareTo
            ' Orders row views by ascending row key value.
            Return Me._rowKeyValue.CompareTo(other._rowKeyValue)
        End Function

#End Region 'Equals

#Region "Operators (2)"

        Public Overloads Shared Operator =(ByVal left As RowView, ByVal right As RowView) As Boolean
            ' Handles Nothing on either side: two Nothing operands are equal, and Nothing on the
            ' left with an instance on the right is not.
            If Not left Is Nothing Then
                Return left.Equals(right)
            Else
                Return right Is Nothing
            End If
        End Operator
        Public Overloads Shared Operator <>(ByVal left As RowView, ByVal right As RowView) As Boolean
            ' Defined through the = operator so the two operators can never disagree.
            Return Not left = right
        End Operator

#End Region 'Operators

#End Region 'Standard Methods

#Region "Debugging (1)"

#Region "Properties (1)"

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue() As String
            Get
                ' Table throws once the instance is disposed, so the exception is caught and shown
                ' as text instead of breaking the debugger display.
                Try
                    Return String.Format("[{0}_View_{1}]", Me.Table.Name, Me.KeyValue)
                Catch ex As Exception
                    Return String.Format("DEBUGGER ERROR: {0}.", ex.Message)
                End Try
            End Get
        End Property

#End Region 'Properties

#End Region 'Debugging

#Region "Disposing (2)"

#Region "Properties (1)"

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property
        Private _isDisposed As Boolean

#End Region ' Properties

#Region "Methods (1)"

        Friend Sub Dispose()
            ' Repeated calls do nothing. Afterwards Table and the members built on it throw, while
            ' KeyValue, Key, TableKey, TableKeyValue and Reference still answer from the stored
            ' key values.
            If Me._isDisposed = False Then
                Me._tableView = Nothing
                Me._appearance3DOverride = Nothing
                Me._isDisposed = True
            End If
        End Sub

#End Region 'Methods

#End Region 'Disposing

#Region "Helpers (1)"

        Private Sub CheckIsDisposed()
            ' Throws with the full type name so the failure identifies the disposed object type.
            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
        End Sub

#End Region 'Helpers

    End Class

End Namespace
