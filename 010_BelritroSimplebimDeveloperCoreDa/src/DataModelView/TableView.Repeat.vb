Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModelView
	''' <summary>
	''' The TableView represents the accessible information in a Table.
	''' </summary>
	<DebuggerDisplay("Name = {name}")>
	Public Class TableView
		Implements IWithOnOffAppearance3D
		Implements IComparable(Of TableView)


#Region "Private Fields"

		Private m_Modelview As ModelView
		Private m_ModelTable As Table
		''' <summary>
		''' Cached copy of the table key value. Key, KeyValue, GetHashCode, Equals and CompareTo
		''' read it, so they keep working after Dispose has cleared m_ModelTable. SetModelTable does
		''' not update it.
		''' </summary>
		Private m_yaxisValue As Integer
		Private m_InscopeColumns As TableViewInscopeColumnCollection
		Private m_FilteredInColumns As TableViewFilteredInColumnCollection
		Private m_ColumnClassifications As ColumnViewClassificationCollection
		Private m_InScopeRows As TableViewInScopeRowCollection
		Private m_FilteredInRows As TableViewFilteredInRowCollection
		Private m_RowClassifications As RowViewClassificationCollection
		Private m_Appearance3D As Appearance3D
		Private m_Appearance3DEnabled As Boolean
		Private m_DefaultIdentity As IdentityBase
		Private m_DefaultColumn As ColumnView
		Private m_NameColumn As ColumnView
		Private m_isdisposed As Boolean

#End Region


#Region "Ctors"

		''' <summary>
		''' Initializes a new instance of the <see cref="TableView"/> class.
		''' </summary>
		''' <param name="parent">The <see cref="ModelView"/> parent.</param>
		''' <param name="modelTable">The underlying <see cref="Table"/>.</param>
		Public Sub New(ByVal parent As ModelView, ByVal modelTable As Table)

			' modelTable must not be Nothing, because its KeyValue, Columns and Rows are read
			' during construction. The parent is stored before any collection is built, so the
			' collection constructors and the overridable hooks below can already reach the model
			' view.
			m_Modelview = parent

			' Explicitly set the table of the model table
			m_ModelTable = modelTable

			' The yaxis is the key value of the underlying table
			m_yaxisValue = m_ModelTable.KeyValue

			' Appearances are enabled by default. TryGetAppearance3DColor and
			' TryGetAppearance3DTransparency consult the parents only while this flag is True.
			m_Appearance3DEnabled = True

			' Do not use the ColumnBase equality operators
			' within this ctor!
			' Every equality operator accesses the Index
			' of the base object. As we are still building/initializing
			' this object we will force a Index rebuilt on every
			' equality compare and this leads to seriuos performance issues.
			' So we will suppress the operator badgering by translating
			' to GetHashCode or Equals(Index) calls.

			' Create the InScope and FilteredIn column collections
			m_InscopeColumns = New TableViewInscopeColumnCollection(Me, m_ModelTable.Columns.Count)
			' The filtered-in collection is given no capacity, unlike the in-scope collection
			' sized from the model table's column count.
			m_FilteredInColumns = New TableViewFilteredInColumnCollection(Me)

			' allocate space for InScopeRows...
			m_InScopeRows = New TableViewInScopeRowCollection(Me, m_ModelTable.Rows.Count)
			m_FilteredInRows = New TableViewFilteredInRowCollection(Me)

			' create the classifications
			m_RowClassifications = New RowViewClassificationCollection(Me)
			m_ColumnClassifications = New ColumnViewClassificationCollection(Me)

			' fill the InScope columns
			Me.BeforeCreateColumns()
			' GetNewColumn, BeforeCreateColumns and AfterCreateColumns are overridable and run
			' inside this base constructor. In VB an override executes before the derived class's
			' own constructor body, so overrides must not rely on fields that body sets.
			For Each c As ColumnBase In m_ModelTable.Columns
				Dim col = Me.GetNewColumn(c)

				' In a plugin derived TableView it is possible, that the creation of the
				' derived object is omitted.
				If col IsNot Nothing Then
					' Columns are added in model-table order. A model column whose view was
					' omitted gets no in-scope entry, so the in-scope count can be lower than the
					' model column count.
					m_InscopeColumns.Add(col)
				End If
			Next
			' AfterCreateColumns sees the complete in-scope column set, but rows do not exist yet.
			Me.AfterCreateColumns(m_InscopeColumns)

			' fill the InScope rows
			Me.BeforeCreateRows()
			For Each r As Row In m_ModelTable.Rows

				Dim rv = Me.GetNewRow(r)

				' In a plugin derived TableView it is possible, that the creation of the
				' derived object is omitted.
				If rv IsNot Nothing Then
					' Rows are only added to the in-scope collection here. CreateAndAddRow also
					' registers the row with the model view; construction does not.
					m_InScopeRows.Add(rv)
				End If

			Next

			' Trim the InScope collection and remove the remaining
			' allocated and unused space.
			m_InScopeRows.TrimExcess()

			' AfterCreateRows runs after TrimExcess, so rows an override adds here may grow the
			' collection again.
			Me.AfterCreateRows(m_InScopeRows)

		End Sub

#End Region


#Region "Serialization"

		''' <summary>
		''' Serializes the columns.
		''' </summary>
		''' <param name="w">The <see cref="StreamSectionWriter" /> that provides writing access.</param>
		Friend Sub Write_Columns(ByVal w As StreamSectionWriter)

			' Write the references key
			w.WriteValue(Me.Key.Value)

			' Write the default identity key or -1 if no default is set
			If Me.m_DefaultIdentity IsNot Nothing Then
				' Only an explicitly set default is written. The fallback to the table's source
				' identity is never persisted, so a reader sees -1 for it.
				w.WriteValue(Me.m_DefaultIdentity.Key.Value)
			Else
				w.WriteValue(-1)
			End If

			' Write the default column key or -1 if no default is set
			If Me.m_DefaultColumn IsNot Nothing Then
				' The stored field is written, not the DefaultColumn property. A computed fallback
				' column is never persisted, and a stored column that ColumnFilter rejects is
				' still written.
				w.WriteValue(Me.m_DefaultColumn.Key.Value)
			Else
				w.WriteValue(-1)
			End If

			' Write the count of InScope columns
			w.WriteValue(Me.m_InscopeColumns.Count)

			' Layout: table key, default identity key or -1, default column key or -1, in-scope
			' count, then one key pair per column. Example: two columns with no defaults give
			' table key, -1, -1, 2, k1, -1, k2, -1, eight values. A reader must consume them in
			' exactly this order.
			For Each col In Me.m_InscopeColumns

				' Write the column key
				w.WriteValue(col.Key.Value)

				' Write the column's default identity key or -1 if none is set
				If col.HasDefaultIdentity Then
					w.WriteValue(col.DefaultIdentity.Key.Value)
				Else
					w.WriteValue(-1)
				End If

			Next

		End Sub

		''' <summary>
		''' Serializes the column classifications.
		''' </summary>
		''' <param name="w">The <see cref="StreamSectionWriter" /> that provides writing access.</param>
		Friend Sub Write_ColumnClassifications(ByVal w As StreamSectionWriter)

			' Write the references keys
			w.WriteValue(Me.Key.Value)

			' Write the classifications
			Me.m_ColumnClassifications.Write(w)

		End Sub

		''' <summary>
		''' Serializes the row classifications.
		''' </summary>
		''' <param name="w">The <see cref="StreamSectionWriter" /> that provides writing access.</param>
		Friend Sub Write_RowClassifications(ByVal w As StreamSectionWriter)

			' Write the references keys
			w.WriteValue(Me.Key.Value)

			' Write the classifications
			Me.m_RowClassifications.Write(w)

		End Sub

		''' <summary>
		''' Clear all classifications.
		''' </summary>
		Friend Sub ClearClassficications()

			' New empty collections replace the old instances. A caller that fetched
			' RowClassifications or ColumnClassifications earlier still holds the old instance.
			m_RowClassifications = New RowViewClassificationCollection(Me)
			m_ColumnClassifications = New ColumnViewClassificationCollection(Me)

		End Sub

#End Region


#Region "Public Properties"

		''' <summary>
		''' Gets the <see cref="TableKey"/> that identifies the <see cref="TableView"/>uniquely.
		''' </summary>
		''' <value>
		''' The <see cref="TableKey"/>.
		''' </value>
		''' <remarks>
		''' The key is internally represented by an integer.
		''' </remarks>
		Public ReadOnly Property Key As TableKey
			Get

				' After Dispose the key is rebuilt from the cached value, so Key never throws,
				' unlike most other members.
				If Me.IsDisposed Then
					Return New TableKey(m_yaxisValue)
				End If

				Return m_ModelTable.Key

			End Get
		End Property

		''' <summary>
		''' Gets the name of the table view.
		''' </summary>
		''' <value>
		''' The <see cref="String"/> name of the table view.
		''' </value>
		Public ReadOnly Property Name As String
			Get

				Me.ThrowIfDisposed()
				' The name comes from the explicit default identity if one is set, otherwise from
				' the table's source identity.
				Return Me.DefaultIdentity.Name

			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="ModelView"/> that contains this object.
		''' </summary>
		''' <value>
		''' The <see cref="ModelView"/> that hosts this <see cref="TableView"/>.
		''' </value>
		Public ReadOnly Property ModelView As ModelView
			Get

				Me.ThrowIfDisposed()
				Return m_Modelview

			End Get
		End Property

		''' <summary>
		''' Get the underlying modeltable.
		''' </summary>
		''' <value>
		''' The associated <see cref="Table"/>/.
		''' </value>
		''' <remarks>
		''' For "virtual" user defined <see cref="TableView"/> the
		''' underlying table will be null.
		''' </remarks>
		Public ReadOnly Property ModelTable As Table
			Get

				Me.ThrowIfDisposed()
				Return m_ModelTable

			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="Model"/> that includes this object.
		''' </summary>
		''' <value>
		''' The parent <see cref="Model"/>.
		''' </value>
		Public ReadOnly Property Model As Model
			Get

				Me.ThrowIfDisposed()
				Return m_Modelview.Model

			End Get
		End Property

		''' <summary>
		''' Gets the parent <see cref="Cube"/>.
		''' </summary>
		''' <value>
		''' The parent <see cref="Cube"/>.
		''' </value>
		Public ReadOnly Property Cube As Cube
			Get

				Me.ThrowIfDisposed()
				Return m_Modelview.Model.Cube

			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the <see cref="TableView"/> is empty.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether the object is empty.
		''' </value>
		Public ReadOnly Property IsEmpty As Boolean
			Get

				' The checks run from cheapest to most costly. An empty model table or zero
				' filtered-in rows returns True before any column is inspected.
				Me.ThrowIfDisposed()

				' does not define any data
				If m_ModelTable.IsEmpty Then
					Return True
				End If

				' no rows or filtered rows provided
				If Me.FilteredInRows.Count = 0 Then
					Return True
				End If

				' no non-empty column
				For Each col In Me.FilteredInColumns
					' One non-empty filtered-in column is enough to return False. With no
					' filtered-in columns at all the result is True.
					If Not col.IsEmpty Then
						Return False
					End If
				Next

				' solely contains empty cells
				Return True

			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the <see cref="TableView"/> is filtered in.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether the <see cref="TableView"/> is filtered in.
		''' </value>
		Public ReadOnly Property IsFilteredIn As Boolean
			Get

				Me.ThrowIfDisposed()
				' Membership is tested by the integer key value, not by instance.
				Return m_Modelview.FilteredInTables.Contains(Me.KeyValue)

			End Get
		End Property

		''' <summary>
		''' Gets the integer key value of the underlying table.
		''' </summary>
		Friend ReadOnly Property KeyValue As Integer
			Get
				Return m_yaxisValue
			End Get
		End Property

		''' <summary>
		''' Replaces the underlying table.
		''' </summary>
		''' <param name="table">The new <see cref="Table"/>.</param>
		Friend Sub SetModelTable(ByVal table As Table)
			' Only the table reference changes. m_yaxisValue keeps the value from construction, so
			' KeyValue, hashing and equality do not follow the new table.
			m_ModelTable = table
		End Sub

		''' <summary>
		''' Removes the in scope row with the given key value from the view.
		''' </summary>
		''' <param name="rowKeyValue">The key value of the row.</param>
		''' <returns>
		''' <c>True</c> if the row was found and removed, otherwise <c>False</c>.
		''' </returns>
		Friend Function RemoveRow(ByVal rowKeyValue As Integer) As Boolean

			' Returns False without side effects when no in-scope row has this key value.
			Dim rv As RowView = Me.InScopeRows.ItemByKeyValue(rowKeyValue)
			If rv Is Nothing Then
				Return False
			End If

			' unregister the row from the model view and the classifications
			m_Modelview.RemoveRowView(rv)
			m_RowClassifications.Remove(rv)

			' remove the row from all column indexes
			For Each col In Me.InScopeColumns
				' Only columns that already have an index are touched. Columns without one have
				' nothing to remove.
				If col.HasIndex Then
					col.GetIndex(False).Remove(rv)
				End If
			Next

			' The filter result is taken before the row leaves the in-scope collection and is
			' passed on to RemoveReference.
			Dim filteredIn As Boolean = Me.RowFilter(rv)
			m_InScopeRows.Remove(rv)

			' The reference is read before Dispose, so the value handed to the model view does not
			' come from a disposed row view.
			Dim reference As ReferenceValue = rv.Reference
			rv.Dispose()

			m_Modelview.RemoveReference(reference, filteredIn)

			Return True

		End Function

		''' <summary>
		''' Gets a value indicating whether the <see cref="TableView"/>
		''' has any in scope columns.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value.
		''' </value>
		Public ReadOnly Property HasColumns As Boolean
			Get

				' return true if any column is in scope
				For Each col In m_InscopeColumns
					' With the default ColumnFilter, which always returns True, this is True
					' exactly when at least one in-scope column exists.
					If ColumnFilter(col) Then
						Return True
					End If
				Next

				' other reasons, return false
				Return False

			End Get
		End Property

		''' <summary>
		''' Get the filtered in columns.
		''' </summary>
		''' <value>
		''' The <see cref="TableViewFilteredInColumnCollection"/> of filteredin colummns.
		''' </value>
		Public ReadOnly Property FilteredInColumns As TableViewFilteredInColumnCollection
			Get
				Return Me.m_FilteredInColumns
			End Get
		End Property

		''' <summary>
		''' Get the inscope columns.
		''' </summary>
		''' <value>
		''' The <see cref="TableViewInscopeColumnCollection"/> of <see cref="ColumnView">colummns</see>.
		''' </value>
		Public ReadOnly Property InScopeColumns As TableViewInscopeColumnCollection
			Get
				Return Me.m_InscopeColumns
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="TableColumnCollection">columns</see> of the modelcolumn.
		''' </summary>
		''' <value>
		''' The <see cref="TableColumnCollection">columns</see>.
		''' </value>
		Public ReadOnly Property ModelTableColumns As TableColumnCollection
			Get
				Return Me.ModelTable.Columns
			End Get
		End Property

		''' <summary>
		''' Gets or sets the default <see cref="ColumnView"/> for cell traversal.
		''' </summary>
		''' <value>
		''' The default <see cref="ColumnView"/>.
		''' </value>
		''' <exception cref="ArgumentException">The column must be contained in the current <see cref="TableView" /> or Nothing (Nothing in VB/nullptr in C++).</exception>
		Public Property DefaultColumn As ColumnView
			Get

				' use predefined m_DefaultColumn if not nothing
				If m_DefaultColumn IsNot Nothing AndAlso ColumnFilter(m_DefaultColumn) Then
					Return m_DefaultColumn
				End If

				' no default has been defined, use the first column available
				Return Me.GetFirstAvailableColumn

			End Get
			Set(value As ColumnView)

				' reset if value = nothing
				If value Is Nothing Then
					m_DefaultColumn = Nothing
					Exit Property
				End If

				' otherwise check, if the column belongs to the table
				If value.Table.KeyValue <> Me.KeyValue Then
					Throw New ArgumentException("The column must be contained in the current TableView or Nothing (Nothing in VB/nullptr in C++)", "value")
				End If

				' remember
				m_DefaultColumn = value

			End Set
		End Property

		''' <summary>
		''' Gets the <see cref="ColumnView"/> containing the default name information.
		''' </summary>
		''' <value>
		''' The <see cref="ColumnView"/> providing the name information.
		''' </value>
		''' <exception cref="ArgumentException">The column must be contained in the current <see cref="TableView" /> or Nothing (Nothing in VB/nullptr in C++).</exception>
		Public Property NameColumn As ColumnView
			Get

				' use predefined NameColumn, if different from nothing
				If Me.m_NameColumn IsNot Nothing AndAlso ColumnFilter(Me.m_NameColumn) Then
					Return Me.m_NameColumn
				End If

				' use the default column if it is a string column
				Dim col As ColumnView = Me.DefaultColumn
				If col IsNot Nothing AndAlso TypeOf col.ModelColumn Is StringColumn Then
					Return col
				End If

				' otherwise use the first available string column
				Return Me.GetFirstAvailableStringColumn()

			End Get
			Set(value As ColumnView)

				' reset if value = nothing
				If value Is Nothing Then
					Me.m_NameColumn = Nothing
					Exit Property
				End If

				' otherwise check, if the column belongs to the table
				If value.Table.KeyValue <> Me.KeyValue Then
					Throw New ArgumentException("The column must be contained in the current TableView or Nothing (Nothing in VB/nullptr in C++)", "value")
				End If

				' check, if the column is a StringColumn
				If TypeOf value.ModelColumn IsNot StringColumn Then
					Throw New ArgumentException("The column must be a column with a string type", "value")
				End If

				' remember
				Me.m_NameColumn = value

			End Set
		End Property

		''' <summary>
		''' Retrieves the first available, filtered in column that is not a reference column.
		''' </summary>
		''' <returns>The <see cref="ColumnView"/>.</returns>
		Private Function GetFirstAvailableColumn() As ColumnView

			' The early return keeps the fallback First below from running on an empty collection.
			If Me.FilteredInColumns.Count = 0 Then
				Return Nothing
			End If

			For Each col In Me.FilteredInColumns
				' Example: with columns [Reference, ReferencedBy, String] the String column is
				' returned. With [Reference, ReferencedBy] the loop finds nothing and the
				' Reference column is returned.
				If col.ModelColumn.ColumnType = ColumnType.Reference Or col.ModelColumn.ColumnType = ColumnType.ReferencedBy Then

					' skip the ReferenceColumns and ReferencedByColumns
					Continue For

				End If

				' the first other column
				Return col
			Next

			' no other column available, return the first one
			Return Me.FilteredInColumns.First

		End Function

		''' <summary>
		''' Retrieves the first available string column.
		''' </summary>
		''' <returns>The <see cref="ColumnView"/></returns>
		Private Function GetFirstAvailableStringColumn() As ColumnView

			If Me.FilteredInColumns.Count = 0 Then
				Return Nothing
			End If

			For Each col In Me.FilteredInColumns
				If TypeOf col.ModelColumn Is StringColumn Then
					Return col
				End If
			Next

			' There is no fallback to a non-string column, so callers must handle Nothing.
			Return Nothing

		End Function

		''' <summary>
		''' Get the column classification contexts for the table.
		''' </summary>
		''' <value>
		''' The <see cref="ColumnViewClassificationCollection"/>.
		''' </value>
		Public ReadOnly Property ColumnClassifications As ColumnViewClassificationCollection
			Get

				Me.ThrowIfDisposed()
				Return Me.m_ColumnClassifications

			End Get
		End Property

		''' <summary>
		''' Get all <see cref="TableIdentityCollection">identities</see> of the <see cref="Table"/>.
		''' </summary>
		''' <value>
		''' The <see cref="TableIdentityCollection"/> of item identities of the <see cref="Table"/>.
		''' </value>
		Public ReadOnly Property Identities As TableIdentityCollection
			Get

				Me.ThrowIfDisposed()
				Return Me.m_ModelTable.Identities

			End Get
		End Property

		''' <summary>
		''' Get the <see cref="TableClassificationCollection">classifications</see> of the <see cref="Table"/>.
		''' </summary>
		''' <value>
		''' The <see cref="TableClassificationCollection">classification collection </see> of the <see cref="Table" />.
		''' </value>
		Public ReadOnly Property Classifications As TableClassificationCollection
			Get

				Me.ThrowIfDisposed()
				Return Me.m_ModelTable.Classifications

			End Get
		End Property

		''' <summary>
		''' Gets the defaulted identity or the source identity of the table.
		''' </summary>
		''' <value>
		'''  The default <see cref="IdentityBase"/>.
		''' </value>
		Public ReadOnly Property DefaultIdentity As IdentityBase
			Get

				Me.ThrowIfDisposed()

				' use predefined m_DefaultIdentity if not nothing
				If Me.m_DefaultIdentity IsNot Nothing Then
					' An explicit default always wins, even if it equals the source identity.
					Return Me.m_DefaultIdentity
				End If

				' use the source identity of the table
				Return Me.m_ModelTable.SourceIdentity

			End Get
		End Property

		''' <summary>
		''' Defines the DefaultIdentity for the <see cref="TableView"/>.
		''' </summary>
		''' <param name="item">The <see cref="IdentityBase"/> to default, or Nothing to reset the default.</param>
		''' <returns>
		''' Returns <c>True</c>, if the identity was defined or reset.
		''' </returns>
		Public Function SetDefaultIdentity(ByVal item As IdentityBase) As Boolean

			Me.ThrowIfDisposed()

			' Passing Nothing is a reset and always reports success.
			If item Is Nothing Then

				' reset the default
				Me.ResetDefaultIdentity()
				Return True

			End If

			' check whether the item belongs to the table
			If Me.m_ModelTable.Identities.Contains(item) = False Then
				Return False
			End If

			' set value
			Me.m_DefaultIdentity = item

			Return True

		End Function

		''' <summary>
		''' Defines the DefaultIdentity of the <see cref="TableView"/> by a key.
		''' </summary>
		''' <param name="key">The <see cref="IdentityKey"/> of the identity to be defined.</param>
		''' <returns>
		''' Returns <c>True</c>, if the identity was defined.
		''' </returns>
		Public Function SetDefaultIdentity(key As IdentityKey) As Boolean

			Me.ThrowIfDisposed()

			' check whether the item belongs to the table
			If Me.m_ModelTable.Identities.Contains(key) = False Then
				' The key overload has no Nothing case. A key unknown to the table returns False
				' and changes nothing.
				Return False
			End If

			' set value
			Me.SetDefaultIdentity(Me.m_ModelTable.Identities.Item(key.Value))

			Return True

		End Function

		''' <summary>
		''' Defines the DefaultIdentity of the <see cref="TableView"/> by a key value.
		''' </summary>
		''' <param name="identityKeyValue">The key value of the identity to be used as default</param>
		''' <returns>Returns <c>True</c>, if the identity was defined.</returns>
		Friend Function SetDefaultIdentity(ByVal identityKeyValue As Integer) As Boolean

			Me.ThrowIfDisposed()

			' check whether the item belongs to the table
			If Me.m_ModelTable.Identities.Contains(identityKeyValue) = False Then
				' Same rule as the key overload, keyed by the raw integer value.
				Return False
			End If

			' set value
			Me.SetDefaultIdentity(Me.m_ModelTable.Identities.Item(identityKeyValue))

			Return True

		End Function

		''' <summary>
		''' Reset the default identity.
		''' </summary>
		Public Sub ResetDefaultIdentity()

			Me.ThrowIfDisposed()
			Me.m_DefaultIdentity = Nothing

		End Sub

		''' <summary>
		''' Create and return a new <see cref="ColumnView"/> for a <see cref="ColumnBase"/> object.
		''' </summary>
		''' <remarks>
		''' This function is overloadable in order to allow
		''' to override the default <see cref="ColumnView"/> against
		''' a user defined version.
		''' </remarks>
		Protected Overridable Function GetNewColumn(ByVal modelColumn As ColumnBase) As ColumnView
			Return New ColumnView(Me, modelColumn)
		End Function

		''' <summary>
		''' Determines whether a <see cref="ColumnView"/> is created for the <see cref="ColumnBase"/>
		''' </summary>
		''' <param name="modelColumn">The <see cref="ColumnBase"/> to be tested</param>
		''' <returns>Returns True if a <see cref="ColumnView"/> is created for the column</returns>
		Friend Function Contains(ByVal modelColumn As ColumnBase) As Boolean
			' The created view is only tested and then discarded. It is never added to the
			' in-scope columns.
			Return GetNewColumn(modelColumn) IsNot Nothing
		End Function

		''' <summary>
		''' Creates the InScope ColumnView for the underlying ColumnBase and adds it to the InScope columns
		''' </summary>
		''' <param name="modelColumn">The underlying <see cref="ColumnBase"/></param>
		Friend Function GetColumnView(ByVal modelColumn As ColumnBase) As ColumnView

			' Unlike ReplaceInScopeColumnValue, this adds without checking whether a view for the
			' same model column is already in scope.
			Dim cv As ColumnView = GetNewColumn(modelColumn)

			' In some cases a derived TableView overrides GetNewColumn such that no ColumnView is
			' allocated for specific ColumnBase objects
			If cv Is Nothing Then
				Return Nothing
			End If

			' add the inscope column into the collection
			Me.m_InscopeColumns.Add(cv)

			Return cv

		End Function

		''' <summary>
		''' Defines if the <see cref="ColumnView"/> is to be included in the InScopeColumns collection
		''' </summary>
		''' <param name="item">The <see cref="ColumnView"/> to be tested for inclusion</param>
		''' <returns>Returns True if the <see cref="ColumnView"/> is inluded</returns>
		Protected Overridable Function ColumnFilter(item As ColumnView) As Boolean
			' Default: every in-scope column is filtered in. Overrides decide FilteredIn
			' behaviour, HasColumns, and the DefaultColumn and NameColumn fallbacks.
			Return True
		End Function

		''' <summary>
		''' For adjusting the InScopeColumns collection before any are added
		''' </summary>
		Protected Overridable Sub BeforeCreateColumns()

		End Sub

		''' <summary>
		''' For adjusting the inscope columns collection after the columns have been added
		''' </summary>
		''' <param name="inScopeColumns">The <see cref="TableViewInscopeColumnCollection"/> after the columns have been created</param>
		Protected Overridable Sub AfterCreateColumns(ByVal inScopeColumns As TableViewInscopeColumnCollection)

		End Sub

		''' <summary>
		''' Replaces the InScope <see cref="ColumnView"/> of a <see cref="ColumnBase"/> with a newly created one.
		''' </summary>
		''' <param name="modelColumn">The underlying <see cref="ColumnBase"/></param>
		Friend Sub ReplaceInScopeColumnValue(ByVal modelColumn As ColumnBase)

			Dim oldColumn As ColumnView = Nothing

			' create the new view, a derived TableView might omit it
			Dim newColumn As ColumnView = Me.GetNewColumn(modelColumn)

			If newColumn IsNot Nothing Then

				' Replacement keeps the key: the old view is removed by key value before the new
				' one is added and mapped to the same key value.
				If Me.m_InscopeColumns.Contains(modelColumn.KeyValue) Then

					' replace the existing view
					oldColumn = Me.m_InscopeColumns.ItemByKeyValue(modelColumn.KeyValue)
					Me.m_InscopeColumns.Remove(oldColumn.KeyValue)
					Me.m_InscopeColumns.Add(newColumn)
					Me.m_InscopeColumns.SetItem(modelColumn.KeyValue, newColumn)

					' keep the default and name columns on the current view
					If Me.m_DefaultColumn IsNot Nothing AndAlso Me.m_DefaultColumn.Key = modelColumn.Key Then
						Me.m_DefaultColumn = newColumn
					End If
					If Me.m_NameColumn IsNot Nothing AndAlso Me.m_NameColumn.Key = modelColumn.Key Then
						Me.m_NameColumn = If(TypeOf newColumn.ModelColumn Is StringColumn, newColumn, Nothing)
					End If

				Else

					' simply add the new view
					Me.m_InscopeColumns.Add(newColumn)

				End If

			ElseIf Me.m_InscopeColumns.Contains(modelColumn.KeyValue) Then

				' the column is no longer in scope, remove the existing view
				oldColumn = Me.m_InscopeColumns.ItemByKeyValue(modelColumn.KeyValue)
				Me.m_InscopeColumns.Remove(oldColumn.KeyValue)

				' reset the default and name columns if they have been removed
				If Me.m_DefaultColumn IsNot Nothing AndAlso Me.m_DefaultColumn.Key = modelColumn.Key Then
					Me.m_DefaultColumn = Nothing
				End If
				If Me.m_NameColumn IsNot Nothing AndAlso Me.m_NameColumn.Key = modelColumn.Key Then
					Me.m_NameColumn = Nothing
				End If

			End If

			' release the replaced view
			If oldColumn IsNot Nothing Then
				' The old view is disposed only after the collection no longer holds it, so the
				' in-scope columns never contain a disposed view.
				oldColumn.Dispose()
			End If

		End Sub

		''' <summary>
		''' Checks if the <see cref="ColumnView"/> is included in the <see cref="TableView"/>.
		''' </summary>
		''' <param name="item">The <see cref="ColumnView"/> to be tested.</param>
		''' <returns>Returns True if the <see cref="ColumnView"/> is included.</returns>
		Friend Function Contains(ByVal item As ColumnView) As Boolean
			Return Me.ColumnFilter(item)
		End Function

#End Region


#Region "Public Rows"

		''' <summary>
		''' Determines if the <see cref="TableView"/> has any inscope <see cref="RowView">rows</see>.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether the <see cref="TableView"/> has any inscope <see cref="RowView">rows</see>.
		''' </value>
		''' <remarks>
		''' An active <see cref="TableView"/> can have any or no inscope <see cref="RowView">rows</see>
		''' as filter criteria might exclude all values.
		''' </remarks>
		Public ReadOnly Property HasRows As Boolean
			Get

				' return true if any row is in scope
				For Each row In Me.m_InScopeRows
					' With the default RowFilter this is True exactly when at least one in-scope
					' row exists.
					If RowFilter(row) Then
						Return True
					End If
				Next

				Return False

			End Get
		End Property

		''' <summary>
		''' Get the filteredin <see cref="RowView">rows</see>.
		''' </summary>
		''' <value>
		''' The <see cref="TableViewFilteredInRowCollection">collection</see> of filteredin <see cref="RowView">rows</see>.
		''' </value>
		Public ReadOnly Property FilteredInRows As TableViewFilteredInRowCollection
			Get
				Return Me.m_FilteredInRows
			End Get
		End Property

		''' <summary>
		''' Get the iin scope <see cref="RowView">rows</see>.
		''' </summary>
		''' <value>
		''' The <see cref="TableViewInScopeRowCollection">collection</see> of in scope <see cref="RowView">rows</see>.
		''' </value>
		Public ReadOnly Property InScopeRows As TableViewInScopeRowCollection
			Get
				Return Me.m_InScopeRows
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="TableRowCollection">rows</see> of the <see cref="Table"/>.
		''' </summary>
		Public ReadOnly Property ModelTableRows As TableRowCollection
			Get
				Return Me.ModelTable.Rows
			End Get
		End Property

		''' <summary>
		''' Creates and allocates a new InScope <see cref="RowView">rowview</see> for the linked <see cref="Row"/>.
		''' </summary>
		''' <param name="a">The <see cref="RowView">object</see>'s source <see cref="Row"/>.</param>
		''' <returns>
		''' The <see cref="RowView"/> instance or Nothing if no row view was created.
		''' </returns>
		''' <remarks>
		''' This function is used by the <see cref="Model"/> class for setting ups its mappings
		''' against the underlying database.
		''' </remarks>
		Friend Function CreateAndAddRow(ByVal a As Row) As RowView

			' Create a new row
			Dim rv As RowView = Me.GetNewRow(a)

			' "Overloading" might create a NULL context
			If rv Is Nothing Then
				' An omitted row view is neither added to the in-scope rows nor registered with
				' the model view.
				Return Nothing
			End If

			' Add the rowview to registers
			Me.m_InScopeRows.Add(rv)

			' Add the rowview to the model view...
			Me.m_Modelview.AddRowView(rv)

			' return the rowview object
			Return rv

		End Function

		''' <summary>
		''' Creates and allocates a new <see cref="RowView">rowview</see> for the linked <see cref="Row"/>.
		''' </summary>
		''' <param name="modelRow">The source row.</param>
		''' <returns>
		''' The <see cref="RowView">rowview</see> context.
		''' </returns>
		Protected Overridable Function GetNewRow(ByVal modelRow As Row) As RowView
			' Also called from the constructor. Returning Nothing omits the row.
			Return New RowView(Me, modelRow)
		End Function

		''' <summary>
		''' Determines if the row meets specific filter criteria.
		''' </summary>
		''' <param name="item">The <see cref="RowView">object</see> to filter.</param>
		''' <returns>
		''' <c>True</c> if the <paramref name="item"/> is filtered in, otherwise <c>False</c>.
		''' </returns>
		''' <remarks>
		''' Returning True (default) does not reject any rows. In order to reject an object
		''' it is necessary to return False for the specific object.
		''' </remarks>
		Protected Overridable Function RowFilter(item As RowView) As Boolean
			' Contains, IsRowFilteredIn, HasRows and RemoveRow all go through this single
			' predicate.
			Return True
		End Function

		''' <summary>
		''' Provides custom initialization before the rows are created.
		''' </summary>
		''' <remarks>The function is executed before the rows have been copied to the table.</remarks>
		Protected Overridable Sub BeforeCreateRows()

		End Sub

		''' <summary>
		''' Provides custom initialization after the row have been created.
		''' </summary>
		''' <param name="inScopeRows">The <see cref="TableView"/> instance that provides access to the created rows.</param>
		Protected Overridable Sub AfterCreateRows(ByVal inScopeRows As TableViewInScopeRowCollection)

		End Sub

		''' <summary>
		''' Checks if the <see cref="TableView"/> contains a <see cref="RowView"/> object.
		''' </summary>
		''' <param name="obj">The <see cref="RowView"/> object.</param>
		''' <returns>
		''' True if the object is contained in this <see cref="TableView"/>.
		''' </returns>
		Friend Function Contains(ByVal obj As RowView) As Boolean

			Return Me.RowFilter(obj)

		End Function

		''' <summary>
		''' Checks if a <see cref="RowView"/> object is filtered in by the <see cref="TableView"/>.
		''' </summary>
		''' <param name="obj">The <see cref="RowView"/> object.</param>
		''' <returns>
		''' True if the object is filtered in.
		''' </returns>
		Friend Function IsRowFilteredIn(ByVal obj As RowView) As Boolean

			Return Me.RowFilter(obj)

		End Function

		''' <summary>
		''' Get the classification contexts for the row.
		''' </summary>
		''' <value>
		''' The <see cref="RowViewClassificationCollection">collection</see> of classifications for the <see cref="RowView">row</see>.
		''' </value>
		Public ReadOnly Property RowClassifications As RowViewClassificationCollection
			Get

				Me.ThrowIfDisposed()
				Return Me.m_RowClassifications

			End Get
		End Property

#End Region


#Region "Appearance3D IWithOnOffAppearance3D"

		''' <summary>
		''' Gets or sets a value indicating whether <see cref="Appearance3D"/> are enabled 
		''' for the <see cref="TableView"/>.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether <see cref="Appearance3D"/> 
		''' are enabled for the <see cref="TableView"/>.
		''' </value>
		Public Property Appearance3DEnabled As Boolean Implements IWithOnOffAppearance3D.Appearance3DEnabled
			Get
				Return Me.m_Appearance3DEnabled
			End Get
			Set(value As Boolean)
				Me.m_Appearance3DEnabled = value
			End Set
		End Property

		''' <summary>
		''' Gets a value indicating whether the object can have a parent.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether the object has a parent object.
		''' </value>
		Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Gets the parent of the <see cref="Appearance3D"/> hierarchy.
		''' </summary>
		''' <value>
		''' The underlying table if it has an override, otherwise the <see cref="ModelView"/>.
		''' </value>
		Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
			Get
				' The parent is the model table only when the table has its own override.
				' Otherwise it is the model view.
				If Me.ModelTable.HasAppearance3DOverride Then
					Return Me.ModelTable
				Else
					Return Me.ModelView
				End If
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the table view has any <see cref="Appearance3D"/> override.
		''' </summary>
		''' <value>
		''' A <see cref="Boolean"/> value indicating whether the <see cref="TableView"/> has any <see cref="Appearance3D"/> override.
		''' </value>
		Public ReadOnly Property HasAppearance3DOverride As Boolean
			Get
				Return (Me.m_Appearance3D IsNot Nothing)
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="Appearance3D"/> override of the <see cref="TableView"/>.
		''' </summary>
		''' <value>
		''' The <see cref="Appearance3D"/>.
		''' </value>
		Public ReadOnly Property Appearance3DOverride As Appearance3D
			Get
				Return Me.m_Appearance3D
			End Get
		End Property

		''' <summary>
		''' Set the view's override appearance for the specified <paramref name="key">key</paramref> in the applications 
		''' <see cref="Cube.Appearances3D"/> collection.
		''' </summary>
		''' <param name="key">The key of the <see cref="Appearance3D"/>.</param>
		Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride

			If String.IsNullOrEmpty(key) Then
				Throw New ArgumentException("The key must be specified", "key")
			End If

			' Both checks run before the current override is removed, so an invalid key throws and
			' leaves the existing override in place.
			If Not Me.Cube.Appearances3D.Contains(key) Then
				Throw New ArgumentException("The key " + key + " is not an instance of Appearance3D", "key")
			End If

			Me.RemoveAppearance3DOverride()

			Me.m_Appearance3D = Me.Cube.Appearances3D(key)

		End Sub

		''' <summary>
		''' Remove any override appearance from the object.
		''' </summary>
		Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride

			If Not Me.m_Appearance3D Is Nothing Then
				Me.m_Appearance3D = Nothing
			End If

		End Sub


		''' <summary>
		''' Gets the <see cref="Color">Color</see> for the appearance.
		''' </summary>
		''' <param name="color">The <see cref="Color"/> to be set.</param>
		''' <returns><c>True</c> if a color is defined.</returns>
		Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor

			Dim enabled As Boolean

			' Color has been defined on the object itself
			If TryGetOwnAppearance3DColor(color, enabled) Then
				Return True
			End If

			' A disabled view returns False without asking the model view or table, so disabling
			' hides inherited colours as well as its own.
			If Not enabled Then
				Return False
			End If

			' Color is overriden on the parent modelview object
			If Me.ModelView.TryGetAppearance3DColorOverride(color) Then
				Return True
			End If

			' Request goes to the underlying ModelTable object
			Return Me.ModelTable.TryGetAppearance3DColor(color)

		End Function

		''' <summary>
		''' Gets the color defined by the override of this object.
		''' </summary>
		''' <param name="color">The <see cref="Color"/> to be set.</param>
		''' <param name="enabled">Set to <c>True</c> if appearances are enabled for this object.</param>
		''' <returns><c>True</c> if the override defines a color.</returns>
		Friend Function TryGetOwnAppearance3DColor(ByRef color As Color, ByRef enabled As Boolean) As Boolean

			' enabled tells the caller whether False means "disabled" or "enabled but no own
			' colour". color is left untouched whenever False is returned.
			If Not Me.Appearance3DEnabled Then
				enabled = False
				Return False
			End If

			enabled = True

			If Not Me.HasAppearance3DOverride Then
				Return False
			End If

			If Not Me.Appearance3DOverride.DefinesColor Then
				Return False
			End If

			color = Me.Appearance3DOverride.Color
			Return True

		End Function


		Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency

			Dim enabled As Boolean

			' Transparency has been set on the object itself
			If TryGetOwnAppearance3DTransparency(transparency, enabled) Then
				Return True
			End If

			' Same chain as for colour: a disabled view stops here and reports no transparency.
			If Not enabled Then
				Return False
			End If

			' Transparency is overriden on the parent modelview object
			If Me.ModelView.TryGetAppearance3DTransparencyOverride(transparency) Then
				Return True
			End If

			' Request goes to the underlying table object
			Return Me.ModelTable.TryGetAppearance3DTransparency(transparency)

		End Function

		''' <summary>
		''' Gets the transparency defined by the override of this object.
		''' </summary>
		''' <param name="transparency">The <see cref="Transparency"/> to be set.</param>
		''' <param name="enabled">Set to <c>True</c> if appearances are enabled for this object.</param>
		''' <returns><c>True</c> if the override defines a transparency.</returns>
		Friend Function TryGetOwnAppearance3DTransparency(ByRef transparency As Transparency, ByRef enabled As Boolean) As Boolean

			' Same contract as TryGetOwnAppearance3DColor. transparency is left untouched whenever
			' False is returned.
			If Not Me.Appearance3DEnabled Then
				enabled = False
				Return False
			End If

			enabled = True

			If Not Me.HasAppearance3DOverride Then
				Return False
			End If

			If Not Me.Appearance3DOverride.DefinesTransparency Then
				Return False
			End If

			transparency = Me.Appearance3DOverride.Transparency
			Return True

		End Function
#End Region


#Region "Equality"

		''' <summary>
		''' Serves as a hash function for a particular type.
		''' </summary>
		''' <returns>
		''' A hash code for the current <see cref="Object"/>.
		''' </returns>
		Public Overrides Function GetHashCode() As Integer
			' Hashing uses only the table key value, consistent with Equals.
			Return m_yaxisValue.GetHashCode
		End Function

		''' <summary>
		''' Determines whether the specified <see cref="Object" /> is equal to the current <see cref="Object" />.
		''' </summary>
		''' <param name="obj">The <see cref="Object" /> to compare with the current <see cref="Object" />.</param>
		''' <returns>
		''' <c>true</c> if the specified <see cref="Object" /> is equal to the current <see cref="Object" />; otherwise, <c>false</c>.
		''' </returns>
		Public Overrides Function Equals(obj As Object) As Boolean

			' If parameter is null return false.
			If obj Is Nothing Then
				Return False
			End If

			' If parameter cannot be cast to TableView return false.
			Dim p As TableView = TryCast(obj, TableView)
			If p Is Nothing Then
				Return False
			End If

			' objects are considered equal if keys are equal
			Return Me.Equals(p)

		End Function


		''' <summary>
		''' Determines whether the provided <see cref="TableView" /> is equal to the current <see cref="Object" />.
		''' </summary>
		''' <param name="obj">The <see cref="Object" /> to compare with the current <see cref="Object" />.</param>
		''' <returns>
		''' <c>true</c> if the current <see cref="TableView" /> and the provided are equal; otherwise, <c>false</c>.
		''' </returns>
		Public Overloads Function Equals(obj As TableView) As Boolean

			' If parameter is null return false.
			If obj Is Nothing Then
				Return False
			End If

			' Equality is by table key value alone, so views of the same table in different model
			' views compare equal, and so does a disposed view.
			Return Me.KeyValue = obj.KeyValue

		End Function

#End Region


#Region "IComparable 4.5.2 style"

		Public Function CompareTo(other As TableView) As Integer Implements IComparable(Of TableView).CompareTo
			' Orders by table key value. other must not be Nothing because its field is read
			' directly.
			Return Me.m_yaxisValue.CompareTo(other.m_yaxisValue)
		End Function

		''' <summary>
		''' Implements the equality operator.
		''' </summary>
		''' <param name="left">The left hand side.</param>
		''' <param name="right">The right hand side.</param>
		''' <returns>The result of the operaton.</returns>
		Public Shared Operator =(left As TableView, right As TableView) As Boolean

			' Nothing equals only Nothing. A non-Nothing left side delegates to Equals, which
			' returns False for a Nothing right side.
			If left Is Nothing Then
				Return right Is Nothing
			End If

			Return left.Equals(right)
		End Operator

		''' <summary>
		''' Implements the non-equality operator.
		''' </summary>
		''' <param name="left">The left hand side.</param>
		''' <param name="right">The right hand side.</param>
		''' <returns>The result of the operaton.</returns>
		Public Shared Operator <>(left As TableView, right As TableView) As Boolean
			Return Not left = right
		End Operator


#End Region


#Region "Dispose Support"

		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return Me.m_isdisposed
			End Get
		End Property

		Friend Sub Dispose()

			' check that the object has not been disposed yet
			If Me.IsDisposed Then
				' Repeated calls are no-ops.
				Exit Sub
			End If

			' release the rows
			Me.m_InScopeRows.Dispose()
			' Collections are disposed and then cleared. Afterwards members guarded by
			' ThrowIfDisposed throw ObjectDisposedException, while Key, KeyValue and equality keep
			' working from the cached key value.
			Me.m_InScopeRows = Nothing

			' release the classifications
			Me.m_RowClassifications.Dispose()
			Me.m_RowClassifications = Nothing
			Me.m_ColumnClassifications.Dispose()
			Me.m_ColumnClassifications = Nothing

			' release the columns
			Me.m_InscopeColumns.Dispose()
			Me.m_InscopeColumns = Nothing
			Me.m_FilteredInColumns.Dispose()
			Me.m_FilteredInColumns = Nothing

			' allow gc to collect
			Me.m_Modelview = Nothing
			Me.m_ModelTable = Nothing
			Me.m_Appearance3D = Nothing
			Me.m_DefaultIdentity = Nothing

			' The flag is set last, so the early-exit check at the top passes only once the
			' release sequence has finished.
			Me.m_isdisposed = True

		End Sub

		Private Sub ThrowIfDisposed()

			If Me.IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType.FullName)
			End If

		End Sub

#End Region


	End Class
End Namespace
