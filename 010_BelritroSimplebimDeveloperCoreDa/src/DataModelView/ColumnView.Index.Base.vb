Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView
    ''' <summary>
    ''' Column index whose in-scope and filtered-in statuses are computed lazily. Loading refreshes
    ''' the in-scope state and resolving refreshes the filtered-in state. A sub-index reads its
    ''' statuses from its parent index.
    ''' </summary>
    Public MustInherit Class ColumnViewIndexBase

#Region "Enums and properties"

        ''' <summary>
        ''' Unknown is the default value, so both statuses read as Unknown until a subclass sets
        ''' them. NoRows and NoValues are treated alike by the distribution and availability
        ''' properties.
        ''' </summary>
        Public Enum ValueStatus
            Unknown
            NoRows
            NoValues
            SingleValue
            MultipleValues
            UniqueValues
        End Enum


        Private WithEvents _parentColumnView As ColumnView

        Private _loaded As Boolean
        Private _needLoading As Boolean
        Private _cellValuesNeedResolving As Boolean

        Private _inScopeStatus As ValueStatus
        Private _planeInScopeValueRowIndex As ValueRowIndex
        Private _filteredInStatus As ValueStatus
        Private _planeFilteredInValueRowIndex As ValueRowIndex

        Private _parentIndex As ColumnViewIndexBase

        ' This index is derived from the subindexes rows.
        Private _SubIndexRows As HashSet(Of Integer)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Both flags start so that the first status read triggers Load and then
        ''' ResolveFilteredInValues.
        ''' </summary>
        Protected Friend Sub New(parent As ColumnView)

            _parentColumnView = parent

            _loaded = False
            _needLoading = True

            _cellValuesNeedResolving = True

            _SubIndexRows = Nothing

            ' The planes start empty rather than Nothing. The Nothing checks below only matter
            ' after DisposeBase or after a setter assigns Nothing.
            _planeInScopeValueRowIndex = New ValueRowIndex()
            _planeFilteredInValueRowIndex = New ValueRowIndex()

        End Sub

#End Region

#Region "Abstract members"

        Protected Friend MustOverride Sub ResolveFilteredInValues()

        Protected Friend MustOverride Function IsInScopeValueRow(rowKeyValue As Integer) As Boolean

        Friend MustOverride Sub Load()

        Friend MustOverride Sub SetDisposed()

        Friend MustOverride Sub HandleCellValueChanged(e As CellValueChangeEventArgs)

        Friend MustOverride Sub HandleRowViewRemoved(rowKeyValue As Integer)

        Public MustOverride ReadOnly Property HasInScopeValues As Boolean

        Public MustOverride Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)

        Public MustOverride Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection

        Public MustOverride ReadOnly Property HasFilteredInValues As Boolean

        Public MustOverride Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)

        Public MustOverride Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection

#End Region

#Region "Friend methods"

        ''' <summary>
        ''' Reassigning a WithEvents field moves the CellValueChanged handler from the old column
        ''' view to the new one.
        ''' </summary>
        Friend Sub SetParent(parent As ColumnView)

            _parentColumnView = parent

        End Sub

        Friend Sub HandleRowViewAdded(row As RowView)

            ' The filtered-in plane only receives the row when the in-scope plane accepts it.
            ' Otherwise the row goes through the subclass's removal handling instead.
            If Me._planeInScopeValueRowIndex.AddRow(row.KeyValue) Then

                Me._planeFilteredInValueRowIndex.AddRow(row.KeyValue)
            Else
                Me.HandleRowViewRemoved(row.KeyValue)
            End If

        End Sub

        Friend Sub AddSubIndexRow(row As RowView)

            Me._SubIndexRows.Add(row.KeyValue)

        End Sub

        Friend Sub RemoveSubIndexRow(rowKeyValue As Integer)

            Me._SubIndexRows.Remove(rowKeyValue)

        End Sub

#End Region

        Protected Friend ReadOnly Property SubIndexRows As HashSet(Of Integer)
            Get
                Return Me._SubIndexRows
            End Get
        End Property


#Region "Protected Friend methods"

        Protected Friend Sub SetInScopeStatus(item As ValueStatus)

            Me._inScopeStatus = item

        End Sub

        Protected Friend Sub SetFilteredInStatus(item As ValueStatus)

            Me._filteredInStatus = item

        End Sub

        ''' <summary>
        ''' Filtered-in data is derived from in-scope data, so an in-scope change also forces
        ''' re-resolving.
        ''' </summary>
        Protected Friend Sub SetInScopeDirty()

            Me._needLoading = True
            Me._cellValuesNeedResolving = True

        End Sub

        ''' <summary>
        ''' This only clears the load flag. Resolving stays pending until SetFilteredInClean, so a
        ''' reload is always followed by a fresh resolve.
        ''' </summary>
        Protected Friend Sub SetInScopeClean()

            Me._needLoading = False

        End Sub

        Protected Friend Sub SetFilteredInDirty()

            Me._cellValuesNeedResolving = True

        End Sub

        Protected Friend Sub SetFilteredInClean()

            Me._cellValuesNeedResolving = False

        End Sub

        Friend Property PlaneInScopeValueRowIndex As ValueRowIndex
            Get
                Return _planeInScopeValueRowIndex
            End Get
            Set(value As ValueRowIndex)
                _planeInScopeValueRowIndex = value
            End Set
        End Property
        Friend Property PlaneFilteredInValueRowIndex As ValueRowIndex
            Get
                Return _planeFilteredInValueRowIndex
            End Get
            Set(value As ValueRowIndex)
                _planeFilteredInValueRowIndex = value
            End Set
        End Property
        Protected Friend Property Loaded As Boolean
            Get
                Return Me._loaded
            End Get
            Set(value As Boolean)
                Me._loaded = value
            End Set
        End Property

        ''' <summary>
        ''' The parent is loaded before this index, so a sub-index never loads against stale parent
        ''' data.
        ''' </summary>
        Protected Friend Sub LoadIfNeeded()

            If Me.IsSubIndex = True Then

                Me._parentIndex.LoadIfNeeded()

            End If

            ' Load runs on first use (_loaded False) or after SetInScopeDirty. Load itself must
            ' clear these flags or it runs on every call.
            If (Me._loaded = False Or Me._needLoading = True) Then

                Load()

            End If

        End Sub
        ''' <summary>
        ''' A sub-index reports only its parent's state and ignores its own flags.
        ''' </summary>
        Protected Friend ReadOnly Property NeedsToBeLoaded As Boolean
            Get
                If Me.IsSubIndex = True Then
                    Return Me._parentIndex.NeedsToBeLoaded
                End If
                Return (Me._loaded = False Or Me._needLoading = True)
            End Get
        End Property

        ''' <summary>
        ''' The order is: own load, then the parent's resolve, then this index's resolve.
        ''' Filtered-in values are resolved on top of loaded in-scope data.
        ''' </summary>
        Protected Friend Sub ResolveFilteredInIfNeeded()

            LoadIfNeeded()

            If Me.IsSubIndex = True Then

                Me._parentIndex.ResolveFilteredInIfNeeded()

            End If

            If Me._cellValuesNeedResolving = True Then
                ResolveFilteredInValues()
            End If

        End Sub

        Protected Friend Property InScopeRowCount As Integer
        Protected Friend Property FilteredInRowCount As Integer
        ''' <summary>
        ''' The plane holds the rows that carry no value. A row is in scope if it is in the plane or
        ''' the subclass reports it as a value row.
        ''' </summary>
        Protected Friend Function IsInScopeRow(rowKeyValue As Integer) As Boolean

            ' Check if row is part of the in-scope plane index or an in-scope value row.
            Return Me.PlaneInScopeValueRowIndex.ContainsRow(rowKeyValue) OrElse IsInScopeValueRow(rowKeyValue)

        End Function

#End Region

#Region "Event handlers"

        Private Sub _parentColumnView_CellValueChanged(e As CellValueChangeEventArgs) Handles _parentColumnView.CellValueChanged

            ' Only a sub-index reacts here. For other indexes this event is ignored.
            If Me.IsSubIndex = True Then
                Me.HandleCellValueChanged(e)
            End If

        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property ParentColumnView As ColumnView
            Get
                Return Me._parentColumnView
            End Get
        End Property

        Public ReadOnly Property IsSubIndex() As Boolean
            Get
                Return Not (Me._parentIndex Is Nothing)
            End Get
        End Property

        Public ReadOnly Property ParentIndex As ColumnViewIndexBase
            Get
                Return Me._parentIndex
            End Get
        End Property

        ''' <summary>
        ''' A sub-index returns the parent's status without loading itself. The parent's getter does
        ''' the loading.
        ''' </summary>
        Public ReadOnly Property InScopeStatus As ValueStatus
            Get
                If Me.IsSubIndex = True Then
                    Return Me._parentIndex.InScopeStatus
                Else
                    LoadIfNeeded()
                    Return Me._inScopeStatus
                End If
            End Get
        End Property

        Public ReadOnly Property FilteredInStatus As ValueStatus
            Get
                If Me.IsSubIndex = True Then
                    Return Me._parentIndex.FilteredInStatus
                Else
                    ResolveFilteredInIfNeeded()
                    Return Me._filteredInStatus
                End If
            End Get
        End Property

        ''' <summary>
        ''' NoRows and NoValues both map to NoValues. This reads the field of this instance, not the
        ''' parent's.
        ''' </summary>
        Public ReadOnly Property InScopeValueDistribution As ValueDistributionType
            Get

                LoadIfNeeded()

                Select Case Me._inScopeStatus

                    Case ValueStatus.Unknown
                        Return ValueDistributionType.Unknown

                    Case ValueStatus.NoRows
                        Return ValueDistributionType.NoValues

                    Case ValueStatus.NoValues
                        Return ValueDistributionType.NoValues

                    Case ValueStatus.SingleValue
                        Return ValueDistributionType.SingleValue

                    Case ValueStatus.MultipleValues
                        Return ValueDistributionType.MultipleValues

                    Case ValueStatus.UniqueValues
                        Return ValueDistributionType.UniqueValues

                End Select

            End Get
        End Property

        Public ReadOnly Property FilteredInValueDistribution As ValueDistributionType
            Get

                ' Ensure the filtered-in values are resolved before reading the filtered-in
                ' status.
                ResolveFilteredInIfNeeded()

                Select Case Me._filteredInStatus

                    Case ValueStatus.Unknown
                        Return ValueDistributionType.Unknown

                    Case ValueStatus.NoRows
                        Return ValueDistributionType.NoValues

                    Case ValueStatus.NoValues
                        Return ValueDistributionType.NoValues

                    Case ValueStatus.SingleValue
                        Return ValueDistributionType.SingleValue

                    Case ValueStatus.MultipleValues
                        Return ValueDistributionType.MultipleValues

                    Case ValueStatus.UniqueValues
                        Return ValueDistributionType.UniqueValues

                End Select

            End Get
        End Property

        Public ReadOnly Property InScopeValueAvailability As ValueAvailablityType
            Get
                ' Ensure the index is loaded.
                LoadIfNeeded()

                ' Order matters. Unknown and empty cases are caught first, so HasEmptyInScopeValue
                ' is only asked when values exist. There it yields Some when any row lacks a
                ' value, else All.
                If Me.InScopeStatus = ValueStatus.Unknown Then
                    Return ValueAvailablityType.Unknown

                ElseIf Me.InScopeStatus = ValueStatus.NoRows OrElse
                        Me.InScopeStatus = ValueStatus.NoValues Then

                    ' No in-scope values due to no rows in-scope.
                    Return ValueAvailablityType.None

                ElseIf Me.HasEmptyInScopeValue = True Then

                    ' No value reference due to empty value.
                    Return ValueAvailablityType.Some

                Else

                    Return ValueAvailablityType.All

                End If
            End Get
        End Property

        Public ReadOnly Property FilteredInValueAvailability As ValueAvailablityType
            Get
                ' Ensure the filtered-in values are resolved.
                ResolveFilteredInIfNeeded()

                If Me.FilteredInStatus = ValueStatus.Unknown Then
                    Return ValueAvailablityType.Unknown

                ElseIf Me.FilteredInStatus = ValueStatus.NoRows OrElse
                        Me.FilteredInStatus = ValueStatus.NoValues Then

                    ' No filtered-in values due to no rows filtered-in.
                    Return ValueAvailablityType.None

                ElseIf Me.HasEmptyFilteredInValue = True Then

                    ' No value reference due to empty value.
                    Return ValueAvailablityType.Some

                Else

                    Return ValueAvailablityType.All

                End If
            End Get
        End Property

        ''' <summary>
        ''' NoValues means every in-scope row is empty, so the answer is True. NoRows and Unknown
        ''' fall through to False, since no rows means no empty row.
        ''' </summary>
        Public ReadOnly Property HasEmptyInScopeValue As Boolean
            Get

                LoadIfNeeded()

                Dim status As ValueStatus = Me.InScopeStatus

                ' Does index have in-scope rows.
                If status = ValueStatus.NoValues Then

                    ' No valid rows for the index.
                    Return True

                ElseIf status = ValueStatus.SingleValue Then

                    Return False

                ElseIf status = ValueStatus.MultipleValues Then

                    ' Need to check depending on insere value.
                    If Me.PlaneInScopeValueRowIndex IsNot Nothing Then

                        ' With several values, an empty value exists exactly when the plane of
                        ' value-less rows is non-empty.
                        Return Me.PlaneInScopeValueRowIndex.Count > 0

                    End If

                ElseIf status = ValueStatus.UniqueValues Then

                    ' All values are unique, therefore no empty value can occur more than once.
                    Return False

                End If

                Return False

            End Get
        End Property

        ''' <summary>
        ''' Same rules as HasEmptyInScopeValue, applied to the filtered-in status and plane.
        ''' </summary>
        Public ReadOnly Property HasEmptyFilteredInValue As Boolean
            Get

                ResolveFilteredInIfNeeded()

                Dim status As ValueStatus = Me.FilteredInStatus

                ' Does index have filtered-in rows.
                If status = ValueStatus.NoValues Then

                    ' No valid rows for the index.
                    Return True

                ElseIf status = ValueStatus.SingleValue Then

                    Return False

                ElseIf status = ValueStatus.MultipleValues Then

                    ' Need to check depending on insere value.
                    If Me.PlaneFilteredInValueRowIndex IsNot Nothing Then

                        Return Me.PlaneFilteredInValueRowIndex.Count > 0

                    End If

                ElseIf status = ValueStatus.UniqueValues Then

                    ' All values are unique, therefore no empty value can occur more than once.
                    Return False

                End If

                Return False

            End Get
        End Property

#End Region

#Region "In-scope data"

        ''' <summary>
        ''' NoValues returns the table's complete in-scope row references, since every row is empty.
        ''' NoRows and Unknown return an empty list.
        ''' </summary>
        Public Function GetEmptyValueInScopeRowReferences() As ReferenceValueList

            LoadIfNeeded()

            Select Case Me.InScopeStatus

                Case ValueStatus.NoValues

                    Return DirectCast(Me.ParentColumnView.Table.InScopeRows.GetRowReferences(), ReferenceValueList)

                    ' In case of a single value in the model view, return an empty in-scope list.
                Case ValueStatus.SingleValue

                    Return New ReferenceValueList()

                    ' In case of multiple values in the model view, check if an empty value is set in the index.
                Case ValueStatus.MultipleValues

                    ' The references are built from the plane's keys and count, so the plane must
                    ' not change while the list is in use.
                    If Me.PlaneInScopeValueRowIndex Is Nothing OrElse Me.PlaneInScopeValueRowIndex.Count = 0 Then

                        ' No empty value is set.
                        Return New ReferenceValueList()

                    Else

                        ' An empty value is found in the index.
                        Return New ReferenceValueList(Me.ParentColumnView.Table.TableIndex, Me.PlaneInScopeValueRowIndex.KeyValues, Me.PlaneInScopeValueRowIndex.Count)

                    End If

                Case ValueStatus.UniqueValues

                    ' No empty value can exist several times, therefore return an empty in-scope list.
                    Return New ReferenceValueList()

            End Select

            ' no valid index status
            Return New ReferenceValueList()

        End Function

        Public Function GetEmptyValueInScopeRows() As RowViewCollection

            LoadIfNeeded()

            Dim referencesList As ReferenceValueList = Me.GetEmptyValueInScopeRowReferences()
            ' The references are turned into row views of the table's model view.
            Return New RowViewCollection(referencesList, CType(Me.ParentColumnView.Table.ModelView, ModelView))

        End Function

#End Region

#Region "Filtered-in data"

        ''' <summary>
        ''' Same as GetEmptyValueInScopeRowReferences, but for the filtered-in status, plane and
        ''' table rows.
        ''' </summary>
        Public Function GetEmptyValueFilteredInRowReferences() As ReferenceValueList

            ResolveFilteredInIfNeeded()

            Select Case Me.FilteredInStatus

                Case ValueStatus.NoValues

                    Return DirectCast(Me.ParentColumnView.Table.FilteredInRows.GetRowReferences(), ReferenceValueList)

                    ' In case of an single empty value in the model view, return an empty filtered-in array.
                Case ValueStatus.SingleValue

                    Return New ReferenceValueList()

                Case ValueStatus.MultipleValues

                    ' In case of multiple empty values in the model view, check if an empty value is set in the index.
                    If Me.PlaneFilteredInValueRowIndex Is Nothing OrElse Me.PlaneFilteredInValueRowIndex.Count = 0 Then

                        ' No empty value is set.
                        Return New ReferenceValueList()

                    Else
                        ' An empty value is found in the index.
                        Return New ReferenceValueList(Me.ParentColumnView.Table.TableIndex, Me.PlaneFilteredInValueRowIndex.KeyValues, Me.PlaneFilteredInValueRowIndex.Count)

                    End If

                Case ValueStatus.UniqueValues

                    ' No empty value can exists several times, therefore return an empty filtered-in array.
                    Return New ReferenceValueList()

            End Select

            ' no valid index status
            Return New ReferenceValueList()

        End Function

        Public Function GetEmptyValueFilteredInRows() As RowViewCollection

            ResolveFilteredInIfNeeded()

            Select Case Me.FilteredInStatus

                Case ValueStatus.NoValues

                    ' Return the in-scope row views of the rows in the filtered-in index.
                    Dim rows As New RowViewCollection()
                    Dim InScopeRowView As RowView

                    ' For NoValues the rows come from the filtered-in plane, not from the table's
                    ' filtered-in rows. Each key must also be found in the table's in-scope rows.
                    For Each rowKey As Integer In Me.PlaneFilteredInValueRowIndex.KeyValues
                        InScopeRowView = DirectCast(Me._parentColumnView.Table.InScopeRows.GetRowView(rowKey), RowView)

                        rows.Add(InScopeRowView)
                    Next

                    Return rows

                Case ValueStatus.SingleValue

                    ' In case of an single empty value in the model view, return an empty collection, because that value is not set.
                    Return New RowViewCollection()

                Case ValueStatus.MultipleValues

                    ' In case of multiple empty values in the model view, check if an empty value is set in the index.
                    If Me.PlaneFilteredInValueRowIndex Is Nothing OrElse Me.PlaneFilteredInValueRowIndex.Count = 0 Then

                        ' No empty value is set.
                        Return New RowViewCollection()

                    Else
                        ' An empty value is found in the index.
                        ' Return the in-scope row views of the rows with an empty value.

                        Dim emptyValueRows As New RowViewCollection()
                        Dim emptyValueRowView As RowView

                        For Each rowKey As Integer In Me.PlaneFilteredInValueRowIndex.KeyValues
                            ' Row views are looked up in the in-scope row set. A key missing there
                            ' yields whatever GetRowView returns for it.
                            emptyValueRowView = DirectCast(Me._parentColumnView.Table.InScopeRows.GetRowView(rowKey), RowView)

                            emptyValueRows.Add(emptyValueRowView)
                        Next

                        Return emptyValueRows

                    End If

                Case ValueStatus.UniqueValues

                    Return New RowViewCollection()

            End Select

            ' No valid index status or empty row collection.
            Return New RowViewCollection()

        End Function

#End Region

#Region "IDisposable Support"

        ''' <summary>
        ''' Setting the WithEvents field to Nothing also detaches the CellValueChanged handler.
        ''' After this, the getters and the Nothing checks above see released references.
        ''' </summary>
        Protected Sub DisposeBase()

            Me._parentColumnView = Nothing

            ' Planes are shared instances, therefore only release them, but do not dispose them.
            Me._planeInScopeValueRowIndex = Nothing
            Me._planeFilteredInValueRowIndex = Nothing
            Me._SubIndexRows = Nothing

        End Sub

#End Region

    End Class
End Namespace
