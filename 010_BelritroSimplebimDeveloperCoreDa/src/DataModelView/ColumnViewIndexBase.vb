Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView

    ''' -------------------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a base class for managing the value index for a <see cref="ColumnView"/>.
    ''' </summary>
    ''' <remarks>
    ''' <note type="note">
    ''' As for every view class, derived classes must not implement any public constructor.
    ''' </note>
    ''' </remarks>
    ''' -------------------------------------------------------------------------------------
    Public MustInherit Class ColumnViewIndexBase

#Region "Private Member Declarations"

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read-only access to the <see cref="ColumnView"/> represented by this
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private WithEvents _parentColumnView As ColumnView

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as loaded.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _loaded As Boolean

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as dirty in regards of the InScope 
        ''' values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _inScopeDirty As Boolean

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as dirty in regards of the FilteredIn 
        ''' values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _filteredInDirty As Boolean

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the <see cref="ValueStatus"/> of the InScope values hold by this
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _inScopeStatus As ValueStatus

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the row keys that are InScope.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _inScopeItems As RowKeyValueList

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the <see cref="ValueStatus"/> of the FilteredIn values hold by this
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _filteredInStatus As ValueStatus

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the row keys that are FilteredIn.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _filteredInItems As RowKeyValueList

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the parent index which represents the base rows, used when resolving rows 
        ''' representing a certain value (For sublist use).
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _parent As ColumnViewIndexBase

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Contains the <see cref="RowView.KeyValue"/>s of all rows that are represented by
        ''' this <see cref="ColumnViewIndexBase"/>. Used to ensure a stable underlying 
        ''' collection of InScope rows for a row subset in this distinct value. Only used 
        ''' for a sub index.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _rowKeys As HashSet(Of Integer)

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the number of InScope rows of this index.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _inScopeRowCount As Integer

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the number of FilteredIn rows of this index.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Private _filteredInRowCount As Integer

#End Region

#Region "Private Methods"

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the CellValueChange event of the parent <see cref="ColumnView"/>.
        ''' </summary>
        ''' <param name="a">A <see cref="CellValueChangeEventArgs"/> that contains the
        ''' event data.</param>
        ''' ---------------------------------------------------------------------------------
        Private Sub OnCellValueChange(a As CellValueChangeEventArgs) _
            Handles _parentColumnView.CellValueChange

            'Only a sub index handles the cell value change itself.
            If Me.IsSubIndex Then

                ' Only a sub index reacts. A non-sub index receives the same event through the
                ' WithEvents field and does nothing here.
                Me.HandleRowCellValueChange(a)

            End If

        End Sub

#End Region

#Region "Protected Member Declarations"

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles necessary updates of a value index when a cell value change has 
        ''' occured.
        ''' </summary>
        ''' <param name="rowKeyValue">The row key of the row that holds the cell with the
        ''' changed value.</param>
        ''' ---------------------------------------------------------------------------------
        Friend MustOverride Sub CellValueInScopeStatusChanged(rowKeyValue As Integer)

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the <see cref="RowView.CellValueChange"/> event by calling the event
        ''' handler with the passed event data.
        ''' </summary>
        ''' <param name="e">The <see cref="CellValueChangeEventArgs"/> containing the event 
        ''' data.</param>
        ''' ---------------------------------------------------------------------------------
        Friend MustOverride Sub HandleRowCellValueChange(e As CellValueChangeEventArgs)

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks this <see cref="ColumnViewIndexBase"/> as disposed.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Friend MustOverride Sub SetDisposed()

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the <see cref="ColumnView"/> represented by this 
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' <param name="parent">The <see cref="ColumnView"/> to represent.</param>
        ''' ---------------------------------------------------------------------------------
        Friend Sub SetParentColumnView(parent As ColumnView)

            ' Assigning the WithEvents field detaches OnCellValueChange from the previous column
            ' view and attaches it to the new one. Passing Nothing only detaches it.
            _parentColumnView = parent

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes a row from the InScope and FilteredIn row keys of this index.
        ''' </summary>
        ''' <param name="row">The <see cref="RowView"/> to remove.</param>
        ''' ---------------------------------------------------------------------------------
        Friend Sub RemoveRow(row As RowView)

            ' Only rows with an empty value are kept in the InScope items. The FilteredIn items
            ' are only touched when the row was found there, so they are treated as a subset of
            ' the InScope items.
            If _inScopeItems.Remove(row.KeyValue) Then
                _filteredInItems.Remove(row.KeyValue)
            Else
                ' The row was not among the empty-value rows, so it holds a value, and the derived
                ' index updates its own value lists for it.
                Me.CellValueInScopeStatusChanged(row.KeyValue)
            End If

            ' Row counts and statuses are not updated above, so the index is rebuilt on the next
            ' read.
            Me.SetInScopeDirty()

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the row keys contained in the subset of a sub index.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend ReadOnly Property SubIndexRows As HashSet(Of Integer)
            Get
                ' This is Nothing for an index that is not a sub index. For a sub index it holds
                ' only keys that were in the parent's scope at construction.
                Return _rowKeys
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the <see cref="ValueStatus"/> of the InScope values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetInScopeStatus(item As ValueStatus)
            _inScopeStatus = item
        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the <see cref="ValueStatus"/> of the FilteredIn values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetFilteredInStatus(item As ValueStatus)
            _filteredInStatus = item
        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as dirty in regards of the InScope 
        ''' and FilteredIn values. This is necessary if e.g. the generating function of a 
        ''' <see cref="ColumnView"/> changes.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetInScopeDirty()

            ' A new scope invalidates the filtered set too, because it is derived from the
            ' in-scope rows. SetFilteredInDirty, by contrast, leaves the InScope values marked
            ' clean.
            _inScopeDirty = True
            _filteredInDirty = True

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as clean in regards of the 
        ''' InScope values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetInScopeClean()
            _inScopeDirty = False
        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as dirty in regards of the FilteredIn 
        ''' values. This is necessary if e.g. the filter object of a <see cref="ColumnView"/>
        ''' changes. 
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetFilteredInDirty()
            _filteredInDirty = True
        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Marks an <see cref="ColumnViewIndexBase"/> as clean in regards of the FilteredIn
        ''' values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub SetFilteredInClean()
            _filteredInDirty = False
        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read/write access to the InScope row keys hold by this
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Friend Property InScopeItems As RowKeyValueList
            Get
                Return _inScopeItems
            End Get
            Set(value As RowKeyValueList)
                ' Derived loaders may replace the whole list. RemoveRow and IsInScopeRow always
                ' use whichever list is current.
                _inScopeItems = value
            End Set
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read/write access to the FilteredIn row keys hold by 
        ''' this <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Friend Property FilteredInItems As RowKeyValueList
            Get
                Return _filteredInItems
            End Get
            Set(value As RowKeyValueList)
                _filteredInItems = value
            End Set
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether an <see cref="ColumnViewIndexBase"/> is loaded.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Property Loaded As Boolean
            Get
                Return _loaded
            End Get
            Set(ByVal value As Boolean)
                _loaded = value
            End Set
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Ensures that this <see cref="ColumnViewIndexBase"/> is up to date.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub LoadIfNeeded()

            'Load the parent first if we are a sub list.
            If Me.IsSubIndex Then _parent.LoadIfNeeded()

            'Load ourselves if not yet loaded or when marked as dirty.
            If Not _loaded Or _inScopeDirty Then Me.LazyLoad()

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Internal use only. Contains the code to actually load the index when dirty or
        ''' not loaded.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Friend MustOverride Sub LazyLoad()

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether an <see cref="ColumnViewIndexBase"/> needs to be loaded.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend ReadOnly Property NeedsToBeLoaded As Boolean
            Get

                Dim bolNeedsToBeLoaded As Boolean

                ' A sub index reports only its parent's state and ignores its own _loaded and
                ' _inScopeDirty flags. LoadIfNeeded still checks both the parent and the sub
                ' index's own flags.
                If Me.IsSubIndex Then
                    'Return whether the parent needs to be loaded.
                    bolNeedsToBeLoaded = _parent.NeedsToBeLoaded
                Else
                    'The index needs to be loaded if it is not yet loaded or when marked as 
                    'dirty.
                    bolNeedsToBeLoaded = Not _loaded Or _inScopeDirty
                End If

                Return bolNeedsToBeLoaded

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Contains the code to resolve which values are filtered in.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub ResolveFilteredInIfNeeded()

            ' Loading comes first because the FilteredIn values are resolved on top of the InScope
            ' state. For a sub index, this also loads the parent before the parent is asked to
            ' resolve.
            Me.LoadIfNeeded()

            'Resolve the parent first if we are a sub list.
            If Me.IsSubIndex Then _parent.ResolveFilteredInIfNeeded()

            ' Only the FilteredIn flag is checked here. LoadIfNeeded looks only at the InScope
            ' flag, so the two states are brought up to date separately.
            If _filteredInDirty Then
                Me.ResolveFilteredInValues()
            End If

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Resolves the values that have been filtered in.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend MustOverride Sub ResolveFilteredInValues()

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the number of InScope rows.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Property InScopeRowCount As Integer
            Get
                Return _inScopeRowCount
            End Get
            Set(value As Integer)
                _inScopeRowCount = value
            End Set
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the number of FilteredIn rows.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Property FilteredInRowCount As Integer
            Get
                Return _filteredInRowCount
            End Get
            Set(value As Integer)
                _filteredInRowCount = value
            End Set
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether a row is contained within the scope of a
        ''' <see cref = "ColumnViewIndexBase" />.
        ''' </summary>
        ''' <param name = "rowKeyValue">The <see cref = "Integer" /> that represents the
        ''' <see cref = "RowView.KeyValue" /> of the given <see cref = "RowView" />.</param>
        ''' <returns>A value of type <see cref = "Boolean" /> that indicates whether the
        ''' given <see cref = "RowView" /> is in scope.</returns>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Function IsInScopeRow(rowKeyValue As Integer) As Boolean

            'Rows with an empty value are held in the InScope items.
            If Me.InScopeItems.Contains(rowKeyValue) Then
                Return True
            Else
                ' Rows holding a value are not in the InScope items, so the derived index decides
                ' for them. A sub index answers from its subset only.
                Return Me.IsInScopeValueRow(rowKeyValue)
            End If

        End Function

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether a row is contained within the scope of a
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' <param name="rowKeyValue">The <see cref="Integer"/> that represents the 
        ''' <see cref="RowView.KeyValue"/> of the given <see cref="RowView"/>.</param>
        ''' <returns>A value of type <see cref="Boolean"/> that indicates whether the
        ''' given <see cref="RowView"/> is in scope.</returns>
        ''' <remarks>
        ''' The function needs to be overriden, if the specific implementation hasn't have 
        ''' access to all rows in scope as in ColumnViewSubIndex, where only a subset of 
        ''' rows is available.
        ''' </remarks>
        ''' ---------------------------------------------------------------------------------
        Protected Friend MustOverride Function IsInScopeValueRow(rowKeyValue As Integer) _
            As Boolean

#End Region

        Protected Friend Sub New(parent As ColumnView)

            ' Assigning the WithEvents field attaches OnCellValueChange to this column view's
            ' CellValueChange event. A non-sub index receives the event but ignores it.
            _parentColumnView = parent

            _loaded = False
            ' Both flags start dirty so that the first LoadIfNeeded and ResolveFilteredInIfNeeded
            ' do the full work.
            _inScopeDirty = True
            _filteredInDirty = True
            ' _parent also stays Nothing, so IsSubIndex is False and SubIndexRows returns Nothing.
            _rowKeys = Nothing

            'Create item lists.
            _inScopeItems = New RowKeyValueList
            ' Both lists exist from construction. The Is Nothing checks further down only matter
            ' after DisposeBase.
            _filteredInItems = New RowKeyValueList

        End Sub

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Executes operations that are necessary to initialize a SUB INDEX.
        ''' </summary>
        ''' <param name="parent">A <see cref="ColumnViewIndexBase"/> that holds the parent
        ''' index.</param>
        ''' <param name="rows">The rows contained in the subset.</param>
        ''' <remarks>
        ''' Indexes with a separate BaseList needs to populate this collection after 
        ''' initialization!
        ''' </remarks>
        ''' ---------------------------------------------------------------------------------
        Protected Friend Sub New(parent As ColumnViewIndexBase, rows As IEnumerable(Of RowView))

            ' _parent is set before anything else because IsSubIndex depends on it and ParentIndex
            ' is read in the loop below. Unlike the other constructor, this one leaves _loaded and
            ' both dirty flags at False. The first LoadIfNeeded still calls LazyLoad because
            ' _loaded is False. ResolveFilteredInIfNeeded skips this index's own
            ' ResolveFilteredInValues until some call sets the FilteredIn flag.
            _parent = parent

            'Set our _parentColumnView and handle cellValueChangeEvent.
            _parentColumnView = _parent.ParentColumnView

            'Create item lists FIRST!
            _inScopeItems = New RowKeyValueList
            _filteredInItems = New RowKeyValueList
            Me.InScopeRowCount = 0
            Me._rowKeys = New HashSet(Of Integer)

            'Initialize the rowKeys HashSet for all rows contained in the subset.  
            For Each row In rows
                'Only add InScope rows in the hashset, as we are later processing on in 
                'scope basis.
                If Me.ParentIndex.IsInScopeRow(row.KeyValue) Then
                    ' Subset rows outside the parent's scope are neither counted nor kept. The
                    ' parent's current lists are used as they stand, and no load is triggered
                    ' here. For example, if five rows are passed and three are in the parent's
                    ' scope, InScopeRowCount becomes 3 and the set holds those three keys.
                    Me.InScopeRowCount += 1
                    _rowKeys.Add(row.KeyValue)
                End If
            Next
            'Trim any exess in memory after adding all rows
            _rowKeys.TrimExcess()

        End Sub

#Region "Public Properties"

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read-access to the <see cref="ColumnView"/> represented by this 
        ''' <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property ParentColumnView As ColumnView
            Get
                Return _parentColumnView
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates if the current <see cref="ColumnViewIndexBase"/> is a sub index, i.e.
        ''' whether it has a parent index.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property IsSubIndex As Boolean
            Get
                ' Within this class, only the sub-index constructor sets _parent.
                Return _parent IsNot Nothing
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the parent <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property ParentIndex As ColumnViewIndexBase
            Get
                Return _parent
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueStatus"/> of the InScope values 
        ''' hold by this <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' <remarks>
        ''' For a SubIndex the status of the parent index is returned.
        ''' </remarks>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property InScopeStatus As ValueStatus
            Get

                ' A sub index returns the parent's status. Its own _inScopeStatus is not read
                ' here, and the sub index is not loaded.
                If Me.IsSubIndex Then

                    'OK! We are a SubIndex -> defer to parent.
                    Return _parent.InScopeStatus

                Else

                    ' Loading refreshes _inScopeStatus before it is returned below.
                    Me.LoadIfNeeded()

                End If

                'If we've got here than the proper _inScopeStatus can be returned.
                Return _inScopeStatus

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueStatus"/> of the FilteredIn values
        ''' hold by this <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' <remarks>
        ''' For a SubIndex the status of the parent index is returned.
        ''' </remarks>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property FilteredInStatus As ValueStatus
            Get

                ' A sub index returns the parent's status. Its own _filteredInStatus is not read
                ' here, and nothing is resolved for the sub index itself.
                If Me.IsSubIndex Then

                    'OK! We are a SubIndex -> defer to parent.
                    Return _parent.FilteredInStatus

                Else

                    ' Resolving loads first, so _filteredInStatus reflects both InScope and
                    ' FilteredIn changes.
                    Me.ResolveFilteredInIfNeeded()

                End If

                'If we've got here than the proper _filteredInStatus can be returned.
                Return _filteredInStatus

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueDistributionType"/> that is valid
        ''' for the objects InScope status. If no row or no value is within scope, 
        ''' <see cref="ValueDistributionType.NoValues"/> will be returned, if the Status is
        ''' Unknown, <see cref="ValueDistributionType.Unknown"/> will be returned. Finally
        ''' if only one value is contained, <see cref="ValueDistributionType.SingleValue"/>
        ''' will be returned, else <see cref="ValueDistributionType.MultipleValues"/> or 
        ''' <see cref="ValueDistributionType.UniqueValues"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property InScopeValueDistribution _
            As ValueDistributionType
            Get

                ' This reads this index's own _inScopeStatus field, not the InScopeStatus
                ' property. For a sub index it therefore gives the sub index's own status rather
                ' than the parent's.
                Me.LoadIfNeeded()

                Select Case _inScopeStatus

                    ' NoRows and NoValues both map to NoValues, so callers cannot tell an empty
                    ' scope from a scope of empty rows.
                    Case ValueStatus.Unknown : Return ValueDistributionType.Unknown
                    Case ValueStatus.NoRows : Return ValueDistributionType.NoValues
                    Case ValueStatus.NoValues _
                        : Return ValueDistributionType.NoValues
                    Case ValueStatus.SingleValue _
                        : Return ValueDistributionType.SingleValue
                    Case ValueStatus.MultipleValues _
                        : Return ValueDistributionType.MultipleValues
                    Case ValueStatus.UniqueValues _
                        : Return ValueDistributionType.UniqueValues

                End Select

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueDistributionType"/> that is valid
        ''' for the objects FilteredIn status. If no row or no value is filtered in, 
        ''' <see cref="ValueDistributionType.NoValues"/> will be returned, if the Status is
        ''' Unknown, <see cref="ValueDistributionType.Unknown"/> will be returned. Finally
        ''' if only one value is contained, <see cref="ValueDistributionType.SingleValue"/>
        ''' will be returned, else <see cref="ValueDistributionType.MultipleValues"/> or 
        ''' <see cref="ValueDistributionType.UniqueValues"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property FilteredInValueDistribution _
           As ValueDistributionType
            Get

                Me.ResolveFilteredInIfNeeded()

                ' NoRows and NoValues both map to NoValues, the same as for the InScope
                ' distribution.
                Select Case _filteredInStatus

                    Case ValueStatus.Unknown _
                        : Return ValueDistributionType.Unknown
                    Case ValueStatus.NoRows _
                        : Return ValueDistributionType.NoValues
                    Case ValueStatus.NoValues _
                        : Return ValueDistributionType.NoValues
                    Case ValueStatus.SingleValue _
                        : Return ValueDistributionType.SingleValue
                    Case ValueStatus.MultipleValues _
                        : Return ValueDistributionType.MultipleValues
                    Case ValueStatus.UniqueValues _
                        : Return ValueDistributionType.UniqueValues

                End Select

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueAvailablityType"/> that is valid
        ''' for the objects InScope status.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property InScopeValueAvailability As ValueAvailablityType
            Get

                Me.LoadIfNeeded()

                ' The order of the tests matters. NoValues is tested before HasEmptyInScopeValue,
                ' which returns True for NoValues, so a column whose rows are all empty reports
                ' None rather than Some.
                If Me.InScopeStatus = ValueStatus.Unknown Then
                    Return ValueAvailablityType.Unknown
                ElseIf Me.InScopeStatus = ValueStatus.NoRows Then
                    Return ValueAvailablityType.None
                ElseIf Me.InScopeStatus = ValueStatus.NoValues Then
                    Return ValueAvailablityType.None
                ElseIf Me.HasEmptyInScopeValue Then
                    Return ValueAvailablityType.Some
                Else
                    ' SingleValue and UniqueValues end up here because HasEmptyInScopeValue is
                    ' False for both.
                    Return ValueAvailablityType.All
                End If

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ValueAvailablityType"/> that is valid
        ''' for the objects FilteredIn status.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property FilteredInValueAvailability As ValueAvailablityType
            Get

                Me.ResolveFilteredInIfNeeded()

                ' The same order applies as for the InScope availability: NoValues gives None
                ' before HasEmptyFilteredInValue could give Some.
                If Me.FilteredInStatus = ValueStatus.Unknown Then
                    Return ValueAvailablityType.Unknown
                ElseIf Me.FilteredInStatus = ValueStatus.NoRows Then
                    Return ValueAvailablityType.None
                ElseIf Me.FilteredInStatus = ValueStatus.NoValues Then
                    Return ValueAvailablityType.None
                ElseIf Me.HasEmptyFilteredInValue Then
                    Return ValueAvailablityType.Some
                Else
                    Return ValueAvailablityType.All
                End If

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to whether the InScope value set contains an empty value.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property HasEmptyInScopeValue As Boolean
            Get

                Me.LoadIfNeeded()

                Select Case Me.InScopeStatus

                    ' NoValues means every in-scope row is empty.
                    Case ValueStatus.NoValues : Return True

                    Case ValueStatus.SingleValue : Return False

                    Case ValueStatus.MultipleValues
                        'Rows with an empty value are held in the InScope items.
                        If Me.InScopeItems IsNot Nothing Then
                            ' In this status the list holds only empty-value rows, so any entry
                            ' means at least one row is empty. For example, ten rows with two
                            ' empty values give a Count of 2 and True.
                            Return Me.InScopeItems.Count > 0
                        Else
                            Return False
                        End If

                    Case ValueStatus.UniqueValues : Return False

                    ' This covers Unknown and NoRows.
                    Case Else
                        'If the value distribution is not known or there are no rows, we 
                        '... don't know yet.
                        Return False

                End Select

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to whether the FilteredIn value set contains an empty 
        ''' value.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public ReadOnly Property HasEmptyFilteredInValue As Boolean
            Get

                Me.ResolveFilteredInIfNeeded()

                Select Case Me.FilteredInStatus

                    ' NoValues means every filtered-in row is empty.
                    Case ValueStatus.NoValues : Return True

                    Case ValueStatus.SingleValue : Return False

                    Case ValueStatus.MultipleValues
                        'Rows with an empty value are held in the FilteredIn items.
                        If Me.FilteredInItems IsNot Nothing Then
                            ' In this status the list holds only empty-value rows, so any entry
                            ' means at least one filtered-in row is empty.
                            Return Me.FilteredInItems.Count > 0
                        Else
                            Return False
                        End If

                    Case ValueStatus.UniqueValues : Return False

                    Case Else
                        'If the value distribution is not known or there are no rows, we 
                        '... don't know yet.
                        Return False

                End Select

            End Get
        End Property

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ReferenceValueList"/> that represent
        ''' the empty value rows in scope of an <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public Function GetEmptyValueInScopeRowReferences() _
            As ReferenceValueList

            Me.LoadIfNeeded()

            Select Case Me.InScopeStatus

                ' With NoValues every in-scope row is empty, so all in-scope rows of the table are
                ' returned. These are the whole table's rows even for a sub index, whose
                ' InScopeStatus is the parent's. DirectCast throws InvalidCastException if
                ' GetRowReferences returns another type.
                Case ValueStatus.NoValues _
                    : Return Me.ParentColumnView.Table.InScopeRows.GetRowReferences

                Case ValueStatus.SingleValue _
                    : Return New ReferenceValueList()

                Case ValueStatus.MultipleValues

                    'Check if we haven't got any empty value rows...
                    If Me.InScopeItems Is Nothing OrElse Me.InScopeItems.Count = 0 Then

                        Return New ReferenceValueList()

                    Else

                        ' The references are built from the empty-value row keys, in the table
                        ' given by TableKeyValue.
                        Return New ReferenceValueList(
                            Me.ParentColumnView.TableKeyValue,
                            Me.InScopeItems.GetIndex,
                            Me.InScopeItems.Count)

                    End If

                Case ValueStatus.UniqueValues _
                    : Return New ReferenceValueList()

                Case Else _
                    : Return New ReferenceValueList()

            End Select

        End Function

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="RowViewCollection"/> that represent the
        ''' empty value rows in scope of an <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public Function GetEmptyValueInScopeRows() _
            As RowViewCollection

            Me.LoadIfNeeded()

            ' The references are wrapped in the ModelView of the column's table.
            ' GetEmptyValueInScopeRowReferences repeats the load check itself.
            Return New RowViewCollection(
                Me.GetEmptyValueInScopeRowReferences, Me.ParentColumnView.Table.ModelView)

        End Function

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="ReferenceValueList"/> that represent
        ''' empty value rows of an <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public Function GetEmptyValueFilteredInRowReferences() _
            As ReferenceValueList

            Me.ResolveFilteredInIfNeeded()

            Select Case Me.FilteredInStatus

                ' With NoValues all filtered-in rows of the table are returned, regardless of any
                ' sub-index subset. DirectCast throws InvalidCastException if GetRowReferences
                ' returns another type.
                Case ValueStatus.NoValues _
                    : Return Me.ParentColumnView.Table.FilteredInRows.GetRowReferences

                Case ValueStatus.SingleValue _
                    : Return New ReferenceValueList()

                Case ValueStatus.MultipleValues

                    'Check if we haven't got any empty value rows...
                    If Me.FilteredInItems Is Nothing OrElse Me.FilteredInItems.Count = 0 Then

                        Return New ReferenceValueList()

                    Else

                        Return New ReferenceValueList(
                            Me.ParentColumnView.TableKeyValue,
                            Me.FilteredInItems.GetIndex,
                            Me.FilteredInItems.Count)

                    End If

                Case ValueStatus.UniqueValues _
                    : Return New ReferenceValueList()

                Case Else : Return New ReferenceValueList()

            End Select

        End Function

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides read access to the <see cref="RowViewCollection"/> that represent the
        ''' empty value rows of an <see cref="ColumnViewIndexBase"/>.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public Function GetEmptyValueFilteredInRows() As RowViewCollection

            Me.ResolveFilteredInIfNeeded()

            Select Case Me.FilteredInStatus

                ' Unlike GetEmptyValueFilteredInRowReferences, the NoValues case here is built
                ' from the FilteredIn items, not from the table's FilteredIn rows.
                Case ValueStatus.NoValues

                    'Create new RowViewCollection to hold the references of rows holding
                    'an empty value.
                    Dim rowCollection As New RowViewCollection()
                    Dim row As RowView
                    For Each rowKeyValue As Integer In Me.FilteredInItems.GetIndex
                        ' Filtered-in keys are looked up among the table's InScopeRows, on the
                        ' basis that every filtered-in row is also in scope.
                        row = _parentColumnView.Table.InScopeRows.Item(
                            rowKeyValue)
                        rowCollection.Add(row)
                    Next
                    Return rowCollection

                Case ValueStatus.SingleValue _
                    : Return New RowViewCollection()

                Case ValueStatus.MultipleValues

                    'Check if we haven't got any empty value rows...
                    If Me.FilteredInItems Is Nothing OrElse Me.FilteredInItems.Count = 0 Then

                        Return New RowViewCollection()

                    Else

                        'Create new RowViewCollection
                        Dim c As New RowViewCollection()
                        Dim r As RowView
                        For Each rowKeyValue As Integer In Me.FilteredInItems.GetIndex
                            ' The lookup uses InScopeRows here too, so every FilteredIn key must
                            ' also be an in-scope row key.
                            r = _parentColumnView.Table.InScopeRows.Item(
                                rowKeyValue)
                            c.Add(r)
                        Next
                        Return c

                    End If

                Case ValueStatus.UniqueValues _
                    : Return New RowViewCollection()

                Case Else _
                    : Return New RowViewCollection()

            End Select

        End Function

#End Region

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes all references to contained collections to facilitate garbage 
        ''' collection.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Protected Sub DisposeBase()

            'Remove trailing references by clearing collections...
            _parentColumnView = Nothing
            ' Clearing _parentColumnView above also detaches the CellValueChange handler. After
            ' this the item lists are Nothing, and IsInScopeRow and RemoveRow dereference them
            ' without a check. _parent is left as it is.
            _inScopeItems = Nothing
            _filteredInItems = Nothing
            _rowKeys = Nothing

        End Sub

#Region "Public MustOverride Declarations"

        ''' <summary>
        ''' Derived indexes hold the rows with values. This base keeps only the empty-value rows,
        ''' the statuses and the dirty state.
        ''' </summary>
        Public MustOverride ReadOnly Property HasInScopeValues As Boolean

        Public MustOverride Function GetInScopeCellValues() _
            As ReadOnlyCollection(Of CellValueBase)

        Public MustOverride Function GetInScopeRowsForCellValue(item As CellValueBase) _
                As RowViewCollection

        Public MustOverride ReadOnly Property HasFilteredInValues As Boolean

        Public MustOverride Function GetFilteredInCellValues() _
            As ReadOnlyCollection(Of CellValueBase)

        Public MustOverride Function GetFilteredInRowsForCellValue(item As CellValueBase) _
                As RowViewCollection

        ''' ---------------------------------------------------------------------------------
        ''' <summary>
        ''' Provides the different kinds of value counts that determines how the 
        ''' <see cref="ColumnView"/> handles its values.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------
        Public Enum ValueStatus
            ' Not known so far
            Unknown = 0
            ' No row in scope so far
            NoRows = 1
            ' No value
            NoValues = 2
            ' One value
            SingleValue = 3
            ' the value is not unique
            MultipleValues = 4
            ' every value is distinct
            UniqueValues = 5
        End Enum

#End Region

    End Class

End Namespace
