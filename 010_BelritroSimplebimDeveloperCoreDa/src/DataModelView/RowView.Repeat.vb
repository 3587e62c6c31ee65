' Presents one data-model row inside a table view, addressed by the row and table key values
' cached at construction rather than by holding the row itself. Most members first check that the
' view has not been disposed, then look the live row up through the parent TableView's model
' table. It also keeps an optional per-row 3D appearance override, resolves colour and
' transparency through a fixed lookup chain, and reports override changes to the owning ModelView.
' Equality, hashing and ordering rely only on the row key value.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing

Namespace DataModelView
	''' <summary>
	''' Represents a View on a Row
	''' </summary>
	<DebuggerDisplay("{DebuggerDisplayValue}")>
	Public NotInheritable Class RowView
		Implements IWithOnOffAppearance3D, IComparable(Of RowView)

		Private _parentTableView As TableView

		''' <summary>
		''' The key values are copied out of the row and table at construction, so KeyValue, Key,
		''' TableKey and a disposed view's Reference keep working after Dispose clears the parent
		''' table reference.
		''' </summary>
		Private ReadOnly _rowKeyValue As Integer
		Private ReadOnly _tableKeyValue As Integer

		Private _appearance3DOverride As Appearance3D
		Private _appearance3DEnabled As Boolean

#Region "Constructors"
		''' <summary>
		''' Creates a instance of a RowView using a <paramref name="parentTableView">RowView's parent TableView</paramref> and the <paramref name="modelRow">associated row in the DataModel</paramref>.
		''' </summary>
		Public Sub New(parentTableView As TableView, modelRow As Row)
			_parentTableView = parentTableView
			_rowKeyValue = modelRow.KeyValue
			_tableKeyValue = parentTableView.TableKeyValue
			' New views start with 3D appearance switched on, so the lookup chain runs through
			' this row until a caller turns it off.
			_appearance3DEnabled = True
		End Sub
#End Region

#Region "Properties"

		Public ReadOnly Property Table As TableView
			Get
				Me.ThrowIfNotSynchronized()
				Return _parentTableView
			End Get
		End Property

		''' <summary>
		''' Returns the Row of DataModel
		''' </summary>
		Public ReadOnly Property ModelRow As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row
			Get
				Me.ThrowIfNotSynchronized()
				' The row is fetched again on every access by its stored key, so the view always
				' reflects whichever Row object the model table currently holds under that key.
				Return _parentTableView.ModelTable.Rows.Item(_rowKeyValue)
			End Get
		End Property

		Friend ReadOnly Property TableName As String
			Get
				Return Me.Table.Name
			End Get
		End Property

		Public ReadOnly Property KeyValue As Integer
			Get
				Return _rowKeyValue
			End Get
		End Property

		''' <summary>
		''' Gets the <seealso cref="RowKey">Key</seealso> of a RowView.
		''' </summary>
		Public ReadOnly Property Key As RowKey
			Get
				Return New RowKey(_rowKeyValue)
			End Get
		End Property

		''' <summary>
		''' Gets the <seealso cref="TableKey">Key</seealso> of a TableView.
		''' </summary>
		Public ReadOnly Property TableKey As TableKey
			Get
				Return New TableKey(_tableKeyValue)
			End Get
		End Property

		''' <summary>
		''' Gets a reference to a RowView.
		''' </summary>
		Public ReadOnly Property Reference As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue
			Get
				' A disposed view has no parent table to resolve the row through, so it rebuilds
				' the reference from the two cached key values instead of throwing.
				If Me.IsDisposed Then
					Return New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(Me._tableKeyValue, Me._rowKeyValue)
				Else
					Return Me.ModelRow.Reference
				End If
			End Get
		End Property

		''' <summary>
		''' Gets the Name of this RowView as <see cref="System.String">String</see>, based on the <seealso cref="Cell.Value">Cell's Value</seealso> of its <seealso cref="TableView.DefaultColumn">Default Column</seealso>.
		''' Equals an empty <see cref="String.Empty">string</see> if the table has no Default Column.
		''' </summary>
		Public ReadOnly Property Name As String
			Get
				Dim cell As Cell
				' Three outcomes are possible: no default column gives an empty string, an
				' available cell gives its value as text, and any other status gives a placeholder
				' such as "#" + status + "Value".
				Dim defaultColumn As ColumnView = _parentTableView.DefaultColumn
				If defaultColumn IsNot Nothing Then
					cell = Me.ModelRow.Cells(defaultColumn.Key)
					If cell.Status = CellStatus.Available Then
						Return cell.Value.ToString
					End If
				Else
					Return String.Empty
				End If
				Return $"#{cell.Status}Value"
			End Get
		End Property

#End Region

		Public ReadOnly Property IsFilteredIn As Boolean
			Get
				Return _parentTableView.IsRowViewFilteredIn(Me)
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)>
		Public ReadOnly Property DebuggerDisplayValue As String
			Get
				Try
					' The Name shown here is the table's name, not the row's; a failure such as a
					' disposed view is caught so the debugger shows the error text instead of
					' throwing.
					Return String.Format("RowKey = {0}, Name = {1}", Me.KeyValue, Me.Table.Name)
				Catch ex As Exception
					Return $"#Error {ex.Message}"
				End Try
			End Get
		End Property

		Public ReadOnly Property Cells As ReadOnlyCollection(Of Cell)
			Get
				Me.ThrowIfNotSynchronized()

				' A new list is built on each call, in the order of the table's filtered-in
				' columns; with no filtered-in columns the result is an empty read-only
				' collection.
				Dim newCellValues As New List(Of Cell)
				Dim cell As Cell

				For Each colView As ColumnView In _parentTableView.FilteredInColumns
					cell = Me.ModelRow.Cells(colView.ModelColumn.Key)
					newCellValues.Add(cell)
				Next

				Return newCellValues.AsReadOnly
			End Get
		End Property

		Default Public ReadOnly Property Cells(key As CellKey) As Cell
			Get
				Me.ThrowIfNotSynchronized()
				Return Me.ModelRow.Cells(key)
			End Get
		End Property

		Default Public ReadOnly Property Cells(key As ColumnKey) As Cell
			Get
				Me.ThrowIfNotSynchronized()
				Return Me.ModelRow.Cells(key)
			End Get
		End Property

		Default Public ReadOnly Property Cells(key As IdentityKey) As Cell
			Get
				Me.ThrowIfNotSynchronized()
				Return Me.ModelRow.Cells(key)
			End Get
		End Property

#Region "IWithShowableCellValue3D"
		Public ReadOnly Property HasReferenceGeometry As Boolean
			Get
				Me.ThrowIfNotSynchronized()
				Return Me.ModelRow.HasReferenceGeometry
			End Get
		End Property
#End Region

#Region "Implementation of IWithOnOffAppearance3D"
		''' <summary>
		''' Turning this off makes the colour and transparency lookups stop at this row and report
		''' nothing, rather than falling through to the table and beyond.
		''' </summary>
		Public Property Appearance3DEnabled As Boolean Implements IWithOnOffAppearance3D.Appearance3DEnabled
			Get
				Return _appearance3DEnabled
			End Get
			Set(value As Boolean)
				_appearance3DEnabled = value
			End Set
		End Property

		Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
			Get
				' Every row view reports a parent, because it can always fall back to its table.
				Return True
			End Get
		End Property

		Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
			Get
				' The model row becomes the parent only while it carries its own override;
				' otherwise the table is the parent.
				If Me.ModelRow.HasAppearance3DOverride Then
					Return DirectCast(Me.ModelRow, IWithAppearance3D)
				End If

				Return DirectCast(Me.Table, IWithAppearance3D)
			End Get
		End Property

		Public ReadOnly Property HasAppearance3DOverride As Boolean
			Get
				Return (_appearance3DOverride IsNot Nothing)
			End Get
		End Property

		Public ReadOnly Property Appearance3DOverride As Appearance3D
			Get
				Return _appearance3DOverride
			End Get
		End Property

		''' <summary>
		''' Sets a Appearance3D instance as override by a provided key
		''' </summary>
		Public Sub SetAppearance3DOverride(key As String) Implements IWithAppearance3D.SetAppearance3DOverride
			' The ModelView is notified only when the stored override actually changed, so setting
			' the same key twice raises a single notification.
			If Me.ApplyAppearance3DOverride(key) Then
				Me.Table.ModelView.SetOverride(Me.Appearance3DOverride, New RowViewCollection(Me))
			End If
		End Sub

		Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
			If Me.ClearAppearance3DOverride() Then
				' As with setting, the ModelView hears about removal only if an override was
				' present, and it is sent Nothing for this one row.
				Me.Table.ModelView.SetOverride(Nothing, New RowViewCollection(Me))
			End If
		End Sub

		''' <summary>
		''' Lookup order is row override, table, ModelView, model row; the first source that yields
		''' a colour wins. If the row or the table reports it is not enabled, the search ends with
		''' False at once. Example: an enabled row without override falls to the table, and if the
		''' table reports disabled, neither ModelView nor ModelRow is consulted.
		''' </summary>
		Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
			'1. IWithAppearance3D spezifisch
			Dim isAssigned As Boolean
			If Me.TryGetOwnAppearance3DColor(color, isAssigned) Then
				Return True
			ElseIf isAssigned = False Then
				Return False
			End If

			'2. IWithAppearance3D -> Parent
			If Me.Table.TryGetAppearance3DColor(color, isAssigned) Then
				Return True
			ElseIf isAssigned = False Then
				Return False
			End If

			'3. IWithAppearance3D -> ModelView
			If DirectCast(Me.Table.ModelView, IWithAppearance3D).TryGetAppearance3DColor(color) Then
				Return True
			End If

			'4. IWithAppearance3D -> ModelRow
			Return Me.ModelRow.TryGetAppearance3DColor(color)
		End Function

		''' <summary>
		''' Returns True only when the row is enabled, has an override and that override defines a
		''' colour; isEnabled tells the caller whether to keep searching on a False result.
		''' </summary>
		Private Function TryGetOwnAppearance3DColor(ByRef color As System.Drawing.Color, ByRef isEnabled As Boolean) As Boolean
			If Me.Appearance3DEnabled Then
				isEnabled = True
			Else
				isEnabled = False
				Return False
			End If

			If Me.HasAppearance3DOverride = False Then
				Return False
			End If

			If Me.Appearance3DOverride.DefinesColor Then
				color = Me.Appearance3DOverride.Color
			Else
				Return False
			End If

			Return True
		End Function

		Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
			'1. IWithAppearance3D -> Current
			Dim isAssigned As Boolean
			If Me.TryGetOwnAppearance3DTransparency(transparency, isAssigned) Then
				Return True
			ElseIf isAssigned = False Then
				Return False
			End If

			'2. IWithAppearance3D -> Parent
			If Me.Table.TryGetAppearance3DTransparency(transparency, isAssigned) = True Then
				Return True
			ElseIf isAssigned = False Then
				Return False
			End If

			'3. IWithAppearance3D -> ModelView
			If DirectCast(Me.Table.ModelView, IWithAppearance3D).TryGetAppearance3DTransparency(transparency) Then
				Return True
			End If

			'4. IWithAppearance3D -> ModelRow
			Return Me.ModelRow.TryGetAppearance3DTransparency(transparency)
		End Function

		''' <summary>
		''' Mirrors the colour helper: isEnabled is False only when this row has 3D appearance
		''' switched off, which makes the caller stop the lookup.
		''' </summary>
		Private Function TryGetOwnAppearance3DTransparency(ByRef transparency As Transparency, ByRef isEnabled As Boolean) As Boolean
			If Me.Appearance3DEnabled Then
				isEnabled = True
			Else
				isEnabled = False
				Return False
			End If

			If Me.HasAppearance3DOverride = False Then
				Return False
			End If

			If Me.Appearance3DOverride.DefinesTransparency Then
				transparency = Me.Appearance3DOverride.Transparency
			Else
				Return False
			End If

			Return True
		End Function
#End Region

#Region "Appearance3DOverride methods"
		''' <summary>
		''' Returns whether anything was removed, so callers can skip notifying the ModelView when
		''' no override existed.
		''' </summary>
		Friend Function ClearAppearance3DOverride() As Boolean
			If _appearance3DOverride IsNot Nothing Then
				_appearance3DOverride = Nothing
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' The key must be non-empty and must name an appearance in the cube's Appearances3D
		''' collection, or an ArgumentException is thrown. The result is True when the stored
		''' override was set or replaced and False when the current override already has this key.
		''' </summary>
		Friend Function ApplyAppearance3DOverride(key As String) As Boolean
			Dim appearance As Appearance3D = Nothing

			If String.IsNullOrEmpty(key) Then ' An empty string. This is a usage error.
				Throw New ArgumentException("Key must not be empty.", "key")
			End If

			If Me.Table.ModelView.Model.Cube.Appearances3D.TryGetItem(key, appearance) = False Then
				Throw New ArgumentException($"Key '{key}' not valid in RowView.SetAppearance3DOverride", "key")
			End If

			If Me.HasAppearance3DOverride = False Then
				_appearance3DOverride = appearance
				Return True
			End If

			If Me.Appearance3DOverride.Key = key Then
				Return False
			End If

			_appearance3DOverride = appearance
			Return True
		End Function

#End Region

#Region "IEquatable"
		''' <summary>
		''' Only the row key feeds the hash, matching Equals, which also ignores the table key.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return _rowKeyValue.GetHashCode()
		End Function

		Public Overrides Function Equals(obj As Object) As Boolean
			If (TypeOf obj Is RowView) = False Then
				Return False
			End If
			Return Me.Equals(DirectCast(obj, RowView))
		End Function

		Public Overloads Function Equals(obj As RowView) As Boolean
			If obj Is Nothing Then
				Return False
			End If

			' Two views are equal when their row key values match, whatever their table or
			' override state.
			Return _rowKeyValue.Equals(obj._rowKeyValue)
		End Function

		Public Function CompareTo(other As RowView) As Integer Implements IComparable(Of RowView).CompareTo
			' Ordering is by ascending row key value, for example a view with key 3 sorts before
			' one with key 7.
			Return _rowKeyValue.CompareTo(other._rowKeyValue)
		End Function

		Public Shared Operator =(left As RowView, right As RowView) As Boolean
			' Handles a Nothing left side here, because calling Equals on it would fail; two
			' Nothing operands count as equal.
			If left Is Nothing Then
				Return (right Is Nothing)
			End If

			Return left.Equals(right)
		End Operator

		Public Shared Operator <>(left As RowView, right As RowView) As Boolean
			Return Not (left = right)
		End Operator
#End Region

#Region "IDisposable Support"
		Public ReadOnly Property IsDisposed As Boolean

		''' <summary>
		''' Dispose may be called more than once; only the first call clears the parent reference
		''' and override and sets the flag.
		''' </summary>
		Friend Sub Dispose()
			If Me.IsDisposed = False Then
				_parentTableView = Nothing
				_appearance3DOverride = Nothing
				_IsDisposed = True
			End If
		End Sub
#End Region

		''' <summary>
		''' Members that call this throw ObjectDisposedException once Dispose has run, because they
		''' would otherwise dereference the cleared parent table.
		''' </summary>
		Private Sub ThrowIfNotSynchronized()
			If Me.IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType.FullName)
			End If
		End Sub
	End Class
End Namespace
