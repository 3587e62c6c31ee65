' Keeps a group of rows inside a tree of groups. Each group holds its own rows, a set of direct
' child groups with at most one ungrouped child, and can present the union of its own rows and all
' its descendants' rows. Adding or removing rows changes the local set, reports the change to the
' model through the owning collection, passes it up through parent groups by comparing cached row
' snapshots, and tells the ungrouped child to refresh. When rows are added under a classification
' whose category holds unique rows, the same rows are taken out of the other manual groups of that
' category. Disposal detaches the group from its parent and collection, can dispose its children,
' and then announces the removal.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
    Partial Public MustInherit Class RowGroupBase
        Implements IDisposable

#Region " Member Declarations "

#Region " Private "

        ''' <summary>
        ''' Per-instance number taken from the shared counter. Equals and the = operator compare
        ''' groups by this value alone, so two instances with the same id count as the same group.
        ''' </summary>
        Private _groupId As Integer
        ''' <summary>
        ''' New random Guid per instance; CloneFrom overwrites it with the source group's value.
        ''' </summary>
        Private _guid As Guid
        ''' <summary>
        ''' Never Nothing once initialized: Nothing or blank input becomes String.Empty, and other
        ''' input is trimmed.
        ''' </summary>
        Private _name As String

        ''' <summary>
        ''' Direct parent, or Nothing for a root group. Only SetParentGroupInternal keeps this field
        ''' and the parent's child set in step.
        ''' </summary>
        Private _parentGroup As RowGroupBase
        ''' <summary>
        ''' Direct children only, including the ungrouped child when there is one. Deeper levels are
        ''' reached by recursion.
        ''' </summary>
        Private _allChildGroups As HashSet(Of RowGroupBase)


        ''' <summary>
        ''' Rows assigned directly to this group. When rows are collected from child groups, rows
        ''' held only by descendants appear in Rows but not here.
        ''' </summary>
        Private _rowsLocal As RowCollection

        ''' <summary>
        ''' Defaults to True. When set, Rows and HasRows include descendants' rows, and parent
        ''' caching and propagation apply.
        ''' </summary>
        Private _collectRowsFromChildGroups As Boolean

        Private _classification As ClassificationBase
        Private _metadata As MetadataCollection
        Private _identities As IdentityCollection

        ''' <summary>
        ''' Created with a reference to this group and set to Nothing on disposal.
        ''' </summary>
        Private _groupProperties As RowGroupPropertyCollection

        ''' <summary>
        ''' WithEvents, so the Handles clauses below are attached to whichever Model this field
        ''' holds. Setting it to Nothing on disposal detaches them.
        ''' </summary>
        Private WithEvents _model As Model


        ''' <summary>
        ''' Gates only this group's own RaiseEvent calls. Notifications sent to the model through
        ''' the collection happen whatever its value.
        ''' </summary>
        Private _raiseEvents As Boolean

#End Region

#Region " Shared "

        ''' <summary>
        ''' Shared across all groups and incremented once per constructed instance. It supplies
        ''' _groupId, so the first group gets 1, the second 2, and so on.
        ''' </summary>
        Private Shared _SafeTempGroupIndex As Integer
        ''' <summary>
        ''' Fixed name given to every ungrouped child that TryGetOrAddUngrouped creates.
        ''' </summary>
        Private Const PRIVATE_UNGROUPED_NAME As String = "UNIQUEROWS"

#End Region

#Region " Events "



#End Region

#End Region

#Region " Abstract Members "







        ''' <summary>
        ''' Called on the ungrouped child whenever its parent's row set or collect mode changes, so
        ''' the child can recompute what it holds.
        ''' </summary>
        Friend MustOverride Sub HandleParentGroupChanged()




#End Region

#Region " Initializations "

        ''' <summary>
        ''' Creates a group with no owning collection, so model notifications are skipped until
        ''' ResolveParents or CloneFrom supplies one.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal classification As ClassificationBase, ByVal model As Model)

            Me._name = name
            Me._classification = classification
            Me._model = model

            InitializeMemberDefaults()

        End Sub

        ''' <summary>
        ''' Creates a group that belongs to a model collection from the start, so changes to name,
        ''' rows and classification are reported to that collection's model.
        ''' </summary>
        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal classification As ClassificationBase, ByVal model As Model)

            Me._name = name
            Me._collection = parent
            Me._classification = classification
            Me._model = model

            InitializeMemberDefaults()

        End Sub

        ''' <summary>
        ''' Shared by both constructors and run after the fields they set, because it normalizes the
        ''' name that was already stored.
        ''' </summary>
        Private Sub InitializeMemberDefaults()

            ' Example: "  Walls " is stored as "Walls", and "   " or Nothing is stored as
            ' String.Empty.
            If String.IsNullOrWhiteSpace(Me._name) Then
                Me._name = String.Empty
            Else
                Me._name = Me._name.Trim
            End If

            ' Increments the shared counter before reading it, so ids start at 1 and no two
            ' constructed groups get the same id from this path.
            _SafeTempGroupIndex += 1
            Me._groupId = _SafeTempGroupIndex

            Me._guid = Guid.NewGuid

            Me._rowsLocal = New RowCollection
            Me._metadata = New MetadataCollection
            Me._identities = New IdentityCollection
            Me._allChildGroups = New HashSet(Of RowGroupBase)
            Me._groupProperties = New RowGroupPropertyCollection(Me)

            ' Groups collect rows from their children unless a subclass turns this off through
            ' SetCollectRowsFromChildGroups.
            Me._collectRowsFromChildGroups = True

        End Sub

#End Region

#Region " Serialization "


        ''' <summary>
        ''' Attaches the group to its collection after loading. Nothing else is rewired here.
        ''' </summary>
        Friend Sub ResolveParents(ByVal model As ModelRowGroupCollection)

            Me._collection = model

        End Sub

        ''' <summary>
        ''' Makes this instance stand in for another group. The id and Guid are copied, so Equals
        ''' and = then treat the two instances as the same group.
        ''' </summary>
        Friend Sub CloneFrom(ByVal other As RowGroupBase)

            ' Runs before any field is overwritten, so the handler still sees this group's
            ' previous state.
            Me.HandlePrepareReplace(other)

            Me._groupId = other._groupId

            Me._guid = other._guid

            ' Assigned through the ParentGroup property rather than the field, so any linking that
            ' property does applies to the clone.
            Me.ParentGroup = other._parentGroup

            ' Copies the set rather than sharing it, so later changes to the source's children do
            ' not show up here.
            Me._allChildGroups = New HashSet(Of RowGroupBase)(other._allChildGroups)

            ' set classification
            Me._classification = other._classification

            Me._raiseEvents = other._raiseEvents

            Me._collection = other._collection

            ' Re-parents each child to this group. For a child whose parent was the source,
            ' SetParentGroupInternal removes it from the source's set. The add step then returns
            ' False because the copied set already holds the child, so HandleChildGroupAdded is
            ' not called for it.
            For Each child As RowGroupBase In Me._allChildGroups
                child.SetParentGroupInternal(Me)
            Next

        End Sub

#End Region

#Region " Public Properites "



        Friend ReadOnly Property GroupId As Integer
            Get
                Return Me.Key.Value
            End Get
        End Property



        ''' <summary>
        ''' Setting the name trims it and treats Nothing as empty. If the result equals the current
        ''' name, nothing happens and no event is raised.
        ''' </summary>
        Public Property Name As String
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)

                Dim e As RowGroupNameChangedEventArgs

                Me.RequireNotDisposed()

                If value Is Nothing Then
                    value = String.Empty
                End If

                value = value.Trim

                If Me._name = value Then Return

                ' The arguments are built before the assignment so that they carry the old name.
                e = New RowGroupNameChangedEventArgs(Me, Me._name)

                Me._name = value

                If Not Me._collection Is Nothing Then

                    ' The model is told first, then this group's own event is raised, and only if
                    ' _raiseEvents is set.
                    Me._collection.Model.OnRowGroupNameChanged(e)

                End If

                If Me._raiseEvents Then

                    ' raise event
                    RaiseEvent RowGroupNameChanged(Me, e)

                End If

            End Set
        End Property


        ''' <summary>
        ''' Switching modes changes what Rows returns, so HandleRowsSet tells the model, the
        ''' ungrouped child and listeners that the whole row set changed.
        ''' </summary>
        Public Property CollectRowsFromChildGroups As Boolean
            Get
                Return Me._collectRowsFromChildGroups
            End Get
            Set(ByVal value As Boolean)

                If Me._collectRowsFromChildGroups = value Then Return

                Me._collectRowsFromChildGroups = value

                Me.HandleRowsSet()

                If Not Me._collection Is Nothing Then

                    Me._collection.Model.OnRowGroupCollectRowsFromChildGroupsChanged(New RowGroupCollectRowsFromChildGroupsChangedEventArgs(Me))

                End If

            End Set
        End Property

        ''' <summary>
        ''' Exposes the live local collection, not a copy. Subclasses that change it directly bypass
        ''' the events raised by the Add and Remove methods.
        ''' </summary>
        Protected Friend ReadOnly Property RowsInternal As RowCollection
            Get
                Return Me._rowsLocal
            End Get
        End Property

        ''' <summary>
        ''' Builds a new merged collection on every call when collecting and children exist.
        ''' Otherwise it returns the local rows without merging.
        ''' </summary>
        Public ReadOnly Property Rows As RowReadOnlyCollection
            Get

                Dim localRows As RowCollection
                Dim processedGroups As HashSet(Of Integer)

                localRows = New RowCollection
                processedGroups = New HashSet(Of Integer)

                Me.RequireNotDisposed()

                ' collect rows from child groups if collection is enabled
                If Me._collectRowsFromChildGroups AndAlso Me.HasChildGroups Then

                    ' processedGroups holds group ids already visited, so a group reached twice
                    ' contributes its rows once. Row duplicates are merged away by
                    ' RowCollection.Merge.
                    Me.CollectAllUniqueRowsFromThisAndDescendants(localRows, processedGroups)

                    Return New RowReadOnlyCollection(localRows)

                End If

                Return Me.LocalRows

            End Get
        End Property

        ''' <summary>
        ''' In collect mode the search stops at the first group, this one or a descendant, that has
        ''' any local rows. In the other mode it checks only this group's own rows.
        ''' </summary>
        Public ReadOnly Property HasRows As Boolean
            Get

                Dim processedGroups As New HashSet(Of Integer)

                Me.RequireNotDisposed()

                If Me._collectRowsFromChildGroups Then

                    Return Me.GroupHasRows(processedGroups)

                Else
                    Me.UpdateRowsIfNeeded()

                    Return Me._rowsLocal.Count > 0

                End If

            End Get
        End Property





        ''' <summary>
        ''' Depth-first search for a descendant whose local rows contain the row. Ungrouped children
        ''' are skipped together with their subtrees. The search follows HashSet order, so when
        ''' several groups hold the row, which one is returned is not fixed.
        ''' </summary>
        Public Function TryGetChildGroupWithRow(ByVal item As Row, ByRef group As RowGroupBase) As Boolean

            If Not Me.HasChildGroups Then Return False

            Dim r As Boolean

            For Each g As RowGroupBase In Me._allChildGroups

                If TypeOf g Is UngroupedRowGroup Then
                    Continue For
                End If

                ' Matches on local rows only. A group that merely collects the row from below is
                ' not reported; its descendant is, through the recursive call.
                If g._rowsLocal(item.Key) Then

                    group = g
                    r = True

                    Exit For

                Else
                    ' The recursive call sets group only when it finds a match, so group stays as
                    ' it was when this returns False.
                    If g.TryGetChildGroupWithRow(item, group) Then

                        r = True
                        Exit For

                    End If
                End If

            Next

            Return r

        End Function


        ''' <summary>
        ''' The getter throws ObjectDisposedException after disposal; the setter does not check.
        ''' </summary>
        Public Property Classification As ClassificationBase
            Get
                Me.RequireNotDisposed()

                Return Me._classification
            End Get
            Set(ByVal value As ClassificationBase)

                ' Uses non-short-circuit And, so both operands are evaluated. This is harmless
                ' here because Is Nothing checks have no side effects.
                If Me._classification Is Nothing And value Is Nothing Then
                    Return
                End If

                If Not Me._classification Is Nothing And Not value Is Nothing Then

                    ' Equal classifications cause an early return, so no event fires. A change
                    ' from or to Nothing always counts as a change.
                    If Me._classification = value Then Return

                End If

                ' The arguments capture the previous classification before it is replaced, so
                ' handlers can tell which one was left.
                Dim e As New RowGroupClassificationChangedEventArgs(Me._classification, Me)

                Me._classification = value

                If Not Me._collection Is Nothing Then

                    ' The collection is told first, for example so it can re-index groups by
                    ' classification, then this group's own event is raised.
                    Me._collection.InternalClassificationReassigned(e)

                End If

                If Me._raiseEvents Then

                    ' raise event
                    RaiseEvent RowGroupClassificationChanged(Me, e)

                End If

            End Set
        End Property




        ''' <summary>
        ''' The single place that keeps _parentGroup and the parent's child set consistent. Passing
        ''' Nothing only detaches. Each child handler runs only when the set actually changed, so a
        ''' repeated add or remove does not fire it twice.
        ''' </summary>
        Friend Sub SetParentGroupInternal(ByVal parent As RowGroupBase)

            ' remove from old parent
            If Not Me._parentGroup Is Nothing Then

                If Me._parentGroup.RemoveChildGroupInternal(Me) Then
                    Me._parentGroup.HandleChildGroupRemoved(Me)
                End If

            End If

            ' Assigned between the detach and attach steps, so the old parent is removed before
            ' the new one is linked.
            Me._parentGroup = parent

            ' add to new parent
            If Not Me._parentGroup Is Nothing Then

                If Me._parentGroup.AddChildGroupInternal(Me) Then
                    Me._parentGroup.HandleChildGroupAdded(Me)
                End If

            End If

        End Sub




        ''' <summary>
        ''' Pre-order list of every descendant, excluding this group, built fresh on each read.
        ''' </summary>
        Public ReadOnly Property ChildGroupsRecursive As RowGroupReadOnlyCollection
            Get
                Dim groups As RowGroupCollection

                Me.RequireNotDisposed()

                groups = New RowGroupCollection

                CollectChildGroupRecursive(Me, True, groups)

                Return groups.AsReadOnly

            End Get
        End Property

        ''' <summary>
        ''' excludeSelf is True only for the starting group. Every recursive call passes False so
        ''' that each descendant is added before its own children.
        ''' </summary>
        Private Sub CollectChildGroupRecursive(ByVal group As RowGroupBase, ByVal excludeSelf As Boolean, ByVal output As RowGroupCollection)

            If Not excludeSelf Then
                output.Add(group)
            End If

            If Not group.HasChildGroups Then Return

            For Each sg As RowGroupBase In group.ChildGroups
                CollectChildGroupRecursive(sg, False, output)
            Next

        End Sub

#End Region

#Region " Public Functions "

#Region " Relations "

        ''' <summary>
        ''' Gets whether this group is parent of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsParentOf(ByVal other As RowGroupBase) As Boolean
            ' Looks only at direct children. For a grandchild this returns False; use IsAncestorOf
            ' for any depth.
            Me.RequireNotDisposed()

            If other Is Nothing Then
                Throw New ArgumentException("The other group is null")
            End If

            Return Me._allChildGroups.Contains(other)

        End Function

        ''' <summary>
        ''' Gets whether this group is child of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsChildOf(ByVal other As RowGroupBase) As Boolean
            Me.RequireNotDisposed()

            If other Is Nothing Then
                Throw New ArgumentException("The other group is null")
            End If

            If Me._parentGroup Is Nothing Then
                Return False
            Else
                ' Compares with the = operator, that is by group id, and not by reference.
                Return Me._parentGroup = other
            End If

        End Function

        ''' <summary>
        ''' Gets whether this group is a descendant of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsDecendantOf(ByVal other As RowGroupBase) As Boolean
            Me.RequireNotDisposed()

            If other Is Nothing Then
                Throw New ArgumentException("The other group is null")
            End If

            Return Me.GetIsDecendantOf(other)

        End Function

        ''' <summary>
        ''' Gets whether this group is a descendant of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetIsDecendantOf(ByVal other As RowGroupBase) As Boolean

            ' Walks up one parent per call until it finds other or reaches a root. Cost grows with
            ' the depth of this group.
            If Me._parentGroup Is Nothing Then
                Return False
            End If

            If Me._parentGroup = other Then
                Return True
            End If

            Return Me._parentGroup.GetIsDecendantOf(other)

        End Function

        ''' <summary>
        ''' Gets whether this group is an ancestor of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsAncestorOf(ByVal other As RowGroupBase) As Boolean
            Me.RequireNotDisposed()

            If other Is Nothing Then
                Throw New ArgumentException("The other group is null")
            End If

            Return Me.GetIsAncestorOf(other)

        End Function

        ''' <summary>
        ''' Gets whether this group is an ancestor of the given rowgroup
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetIsAncestorOf(ByVal other As RowGroupBase) As Boolean

            ' Depth-first search over the whole subtree. It returns as soon as other is found,
            ' otherwise it visits every descendant.
            For Each g As RowGroupBase In Me._allChildGroups

                If g = other Then
                    Return True
                End If

                If g.GetIsAncestorOf(other) Then
                    Return True
                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' Gets whether the other group is a sibling of this group
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsSiblingOf(ByVal other As RowGroupBase) As Boolean
            Me.RequireNotDisposed()

            If other Is Nothing Then
                Throw New ArgumentException("The other group is null")
            End If

            ' A root group has no siblings. A group that has a parent also counts as its own
            ' sibling, because its parent contains it.
            If Me._parentGroup Is Nothing Then
                Return False
            End If

            Return Me._parentGroup.IsParentOf(other)

        End Function

#End Region

#Region " Metadata "


#End Region

#Region " Ungrouped "


        ''' <summary>
        ''' True while this group has an ungrouped child. The slot is filled by
        ''' AddChildGroupInternal and cleared by RemoveChildGroupInternal.
        ''' </summary>
        Public ReadOnly Property HasUngrouped As Boolean
            Get
                Return Not (Me._ungrouped Is Nothing)
            End Get
        End Property

        Public ReadOnly Property Ungrouped As UngroupedRowGroup
            Get
                Return Me._ungrouped
            End Get
        End Property

        ''' <summary>
        ''' Returns False only when called on an ungrouped group, since those never get their own
        ''' ungrouped child. Otherwise it returns the existing child or creates one.
        ''' </summary>
        Public Function TryGetOrAddUngrouped(ByRef ungrouped As UngroupedRowGroup) As Boolean

            Dim group As UngroupedRowGroup

            If TypeOf Me Is UngroupedRowGroup Then
                Return False
            End If

            ' return existing
            If Me.HasUngrouped Then

                ungrouped = Me.Ungrouped

                Return True

            End If

            ' Every ungrouped child gets the fixed name, so names do not tell apart the ungrouped
            ' children of different parents.
            group = New UngroupedRowGroup(Me, PRIVATE_UNGROUPED_NAME)

            ' set definition
            If Me.HasClassification Then
                ' Copies the parent's classification so the new child takes part in the same
                ' category rules.
                group.Classification = Me.Classification
            End If

            ' add
            group.SetParentGroupInternal(Me)

            ' if part of the model, add it to the model.
            If Not Me._collection Is Nothing Then

                ' Registers the new child with the model only when this group belongs to a
                ' collection.
                Me._collection.Add(Me._ungrouped)

            End If

            ungrouped = Me._ungrouped

            Return True

        End Function

#End Region

#Region " Rows "

#Region " Add / Remove rows "

        Friend Sub RemoveRow(ByVal item As Row)
            Me.RemoveRowInternal(item)
        End Sub

        ''' <summary>
        ''' Returns False, and the caller then skips HandleChildGroupAdded, when the child is
        ''' already present. An ungrouped child is also stored in the dedicated slot.
        ''' </summary>
        Friend Function AddChildGroupInternal(ByVal item As RowGroupBase) As Boolean

            If Me._allChildGroups.Contains(item) Then
                Return False
            End If

            If TypeOf item Is UngroupedRowGroup Then

                ' Only one ungrouped child is allowed per group. A second one causes
                ' ArgumentException before the set is changed.
                If Me.HasUngrouped Then
                    Throw New ArgumentException(String.Format("The group {0} already has ungrouped rows, can not add {1}.", Me.Name, item.Name))
                End If

                Me._ungrouped = DirectCast(item, UngroupedRowGroup)

            End If

            Me._allChildGroups.Add(item)

            Return True

        End Function

        ''' <summary>
        ''' Clears the ungrouped slot when that child is the one being removed, then reports whether
        ''' the set held the item.
        ''' </summary>
        Private Function RemoveChildGroupInternal(ByVal item As RowGroupBase) As Boolean

            If Me.HasUngrouped AndAlso Me.Ungrouped = item Then

                Me._ungrouped = Nothing

            End If

            Return Me._allChildGroups.Remove(item)

        End Function

        ''' <summary>
        ''' Refreshes this group's rows before merging them, then records its id before visiting
        ''' children so that a group reached along two paths is merged only once.
        ''' </summary>
        Private Sub CollectAllUniqueRowsFromThisAndDescendants(ByVal output As RowCollection, ByVal processedGroups As HashSet(Of Integer))

            ' update rows
            Me.UpdateRowsIfNeeded()

            ' add local rows
            output.Merge(Me._rowsLocal)

            ' add group as processed
            processedGroups.Add(Me._groupId)

            ' add child rows
            If Me.HasChildGroups Then

                For Each g As RowGroupBase In Me.ChildGroups

                    ' only collect rows from child groups when group was not yet processed
                    If Not processedGroups.Contains(g.GroupId) Then
                        g.CollectAllUniqueRowsFromThisAndDescendants(output, processedGroups)
                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' true when our group has rows
        ''' </summary>
        ''' <param name="processedGroups"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GroupHasRows(ByVal processedGroups As HashSet(Of Integer)) As Boolean

            ' Refreshes rows first, because local rows may be computed lazily and would otherwise
            ' read as empty.
            Me.UpdateRowsIfNeeded()

            ' add group as processed
            processedGroups.Add(Me._groupId)

            ' has local rows
            If Me._rowsLocal.Count > 0 Then
                Return True
            End If

            ' check child groups
            If Me.HasChildGroups Then

                For Each g As RowGroupBase In Me.ChildGroups

                    ' only check child groups when group was not yet processed
                    If Not processedGroups.Contains(g.GroupId) Then

                        If g.GroupHasRows(processedGroups) Then
                            Return True
                        End If

                    End If

                Next

            End If

            Return False

        End Function

        ''' <summary>
        ''' Adds up local counts down the whole subtree without removing duplicates. Example: a
        ''' parent with rows {A, B} and a child with {B, C, D} gives 5, while Rows would give 4.
        ''' </summary>
        Private Function GetRowCountRecursive() As Integer

            Dim r As Integer

            Me.UpdateRowsIfNeeded()

            r = Me._rowsLocal.Count

            If Me.HasChildGroups Then

                For Each g As RowGroupBase In Me.ChildGroups

                    r += g.GetRowCountRecursive

                Next

            End If

            Return r

        End Function

        ''' <summary>
        ''' Changes the mode without calling HandleRowsSet or notifying the model, unlike the public
        ''' property setter.
        ''' </summary>
        Protected Sub SetCollectRowsFromChildGroups(ByVal value As Boolean)
            Me._collectRowsFromChildGroups = value
        End Sub

        Public ReadOnly Property GroupProperties As RowGroupPropertyCollection
            Get
                Return Me._groupProperties
            End Get
        End Property

        ''' <summary>
        ''' Adds any property definitions this group lacks, then copies each value. Where the source
        ''' has no value the target's value is removed. Properties found only on the target are left
        ''' untouched.
        ''' </summary>
        Public Sub CopyGroupProperties(ByVal source As RowGroupBase)

            For Each p As RowGroupProperty In source.GroupProperties

                If Not Me.GroupProperties.Contains(p.Definition.Identity.Key) Then
                    Me.GroupProperties.Add(p.Definition)
                End If

                If p.HasValue Then
                    Me.GroupProperties.TrySetValue(p.Definition.Identity, p.Value)
                Else
                    Me.GroupProperties.RemoveValue(p.Definition.Identity)
                End If

            Next

        End Sub

        ''' <summary>
        ''' Wraps the row in a one-element array. The result is True only when exactly that row was
        ''' actually added, not when it was already present or rejected.
        ''' </summary>
        Protected Function AddRowInternal(ByVal item As Row) As Boolean

            Dim removed As New RowGroupsRemovedRows
            Dim items As Row() = New Row(0) {}

            items(0) = item

            Return Me.AddRowsInternal(items, removed).Count = 1

        End Function

        Protected Function AddRowsInternal(ByVal items As IEnumerable(Of Row)) As RowCollection

            Dim removed As New RowGroupsRemovedRows

            Return AddRowsInternal(items, removed)

        End Function

        ''' <summary>
        ''' removed collects the rows that the unique-category rule takes out of other manual
        ''' groups, so callers of this overload can see what else changed.
        ''' </summary>
        Protected Function AddRowsInternal(ByVal items As IEnumerable(Of Row), ByVal removed As RowGroupsRemovedRows) As RowCollection

            Dim cat As RowGroupCategory = Nothing
            Dim rowsAdded As HashSet(Of Integer)
            Dim r As RowCollection
            Dim rowsRejected As HashSet(Of Integer)
            Dim args As RowGroupRowsAddedEventArgs

            ' While the cube is loading, the local set is replaced with the given rows as they
            ' are, with no duplicate check, no IsRowAllowed and no events. The returned collection
            ' is the group's live local set.
            If Not Me._collection Is Nothing AndAlso Me._collection.Model.Cube.IsLoading Then

                Me._rowsLocal = New RowCollection(items)

                Return Me._rowsLocal

            End If

            ' create sets of added and rejected rows
            rowsAdded = New HashSet(Of Integer)
            rowsRejected = New HashSet(Of Integer)

            ' update cached rows
            Me.UpdateCachedRows()

            r = New RowCollection

            ' do not add row twice
            For Each row As Row In items

                ' Rows already held locally are skipped silently and do not appear in the returned
                ' collection.
                If Me._rowsLocal(row) Then
                    Continue For
                End If

                ' The allow or reject verdict is cached per row key, so IsRowAllowed runs at
                ' most once per row in a call.
                If rowsRejected.Contains(row.KeyValue) Then
                    Continue For
                End If

                ' Example: for items [A, B, B] where B is not allowed, IsRowAllowed runs once for
                ' A and once for B. The second B is skipped through rowsRejected, and the result
                ' holds only A.
                If rowsAdded.Contains(row.KeyValue) Then
                    Me._rowsLocal.Add(row)
                    r.Add(row)

                Else
                    If Me.IsRowAllowed(row) Then
                        rowsAdded.Add(row.KeyValue)
                        Me._rowsLocal.Add(row)
                        r.Add(row)

                    Else
                        rowsRejected.Add(row.KeyValue)

                    End If

                End If

            Next

            ' Every notification below fires only when at least one row was added, so an
            ' all-duplicate or all-rejected call is silent.
            If r.Count > 0 Then

                ' create event args
                args = New RowGroupRowsAddedEventArgs(Me, r)

                If Not Me._collection Is Nothing Then

                    Me._collection.Model.OnRowGroupRowsAdded(args)

                End If

                If Me.HasParentGroup Then

                    ' Passes the added rows upward. Each ancestor keeps only the rows that were
                    ' missing from its own snapshot and forwards those further.
                    Me.ParentGroup.ContainerRowsAdded(r)

                End If

                If Me._raiseEvents Then

                    ' raise event
                    RaiseEvent RowGroupRowsAdded(Me, args)

                End If

                ' update classification
                If Me.HasClassification AndAlso
                    Me.DetermineCategoryAndClassification(Me.Classification, cat) Then

                    Me.HandleRowsAdded(r, Me, cat, removed)

                End If

                ' notify the ungrouped set that rows were added
                If Not Me._ungrouped Is Nothing Then

                    Me._ungrouped.HandleParentGroupChanged()

                End If

            End If

            Return r

        End Function


        ''' <summary>
        ''' Announces that the row set as a whole changed. The ungrouped child is refreshed before
        ''' this group's own event is raised.
        ''' </summary>
        Private Sub HandleRowsSet()

            Dim args As New RowGroupRowsSetEventArgs(Me)

            If Not Me._collection Is Nothing Then

                Me._collection.Model.OnRowGroupRowsSet(args)

            End If

            If Not Me._ungrouped Is Nothing Then

                Me._ungrouped.HandleParentGroupChanged()

            End If

            If Me._raiseEvents Then

                ' raise event
                RaiseEvent RowGroupRowsSet(Me, args)

            End If

        End Sub

        ''' <summary>
        ''' Wraps the row in a one-element array. The result is True when the row was found and
        ''' removed from the local set.
        ''' </summary>
        Protected Function RemoveRowInternal(ByVal item As Row) As Boolean

            Dim items As Row() = New Row(0) {}

            items(0) = item

            Return Me.RemoveRowsInternal(items).Count > 0

        End Function

        Protected Function RemoveRowsInternal(ByVal items As IEnumerable(Of Row)) As RowReadOnlyCollection

            ' The snapshot must be taken before removing, because ContainerRowsRemoved compares
            ' the parent's cached rows with its current Rows to find what vanished.
            Me.UpdateCachedRows()

            Dim r As New RowCollection
            Dim args As RowGroupRowsRemovedEventArgs

            For Each item As Row In items

                ' Rows not held locally are skipped, so removing rows that only come from
                ' descendants does nothing here.
                If Not Me._rowsLocal.Remove(item) Then
                    Continue For
                End If

                r.Add(item)

            Next

            If r.Count > 0 Then

                ' create event args
                args = New RowGroupRowsRemovedEventArgs(Me, r)

                If Not Me._collection Is Nothing Then

                    Me._collection.Model.OnRowGroupRowsRemoved(args)

                End If

                If Me.HasParentGroup Then

                    ' No rows are passed up. Each ancestor works out its own losses, because a
                    ' removed row may still reach it through another child.
                    Me.ParentGroup.ContainerRowsRemoved()

                End If

                If Me._raiseEvents Then

                    ' raise event
                    RaiseEvent RowGroupRowsRemoved(Me, args)

                End If

                If Not Me._ungrouped Is Nothing Then
                    Me._ungrouped.HandleParentGroupChanged()
                End If

            End If

            Return r.AsReadOnly

        End Function

        ''' <summary>
        ''' Does nothing when there are no local rows, so no event fires for an empty group. Parent
        ''' groups are not notified here.
        ''' </summary>
        Protected Sub ClearRowsInternal()

            Dim args As RowGroupRowsClearedEventArgs

            If Not HasLocalRows Then Return

            ' create event args
            args = New RowGroupRowsClearedEventArgs(Me, Me._rowsLocal)

            ' remove all rows
            Me._rowsLocal.Clear()

            If Not Me._collection Is Nothing Then

                Me._collection.Model.OnRowGroupRowsCleared(args)

            End If

            If Me._raiseEvents Then

                ' raise event
                RaiseEvent RowGroupRowsCleared(Me, args)

            End If

            If Not Me._ungrouped Is Nothing Then

                Me._ungrouped.HandleParentGroupChanged()

            End If

        End Sub

#End Region

#Region " Reading rows "

        ''' <summary>
        ''' Caches the current collected rows in _rows, then does the same for each ancestor up to
        ''' the first one that does not collect or has no collection. Groups in other modes keep no
        ''' snapshot.
        ''' </summary>
        Private Sub UpdateCachedRows()

            If Me._collectRowsFromChildGroups AndAlso Not Me._collection Is Nothing Then

                ' set cached rows
                Me._rows = New RowCollection(Me.Rows)

                ' update the cached rows of the parent group too
                If Me.HasParentGroup Then
                    Me.ParentGroup.UpdateCachedRows()
                End If

            End If

        End Sub

#End Region

#End Region

#End Region

#Region " Events Handling "

#Region " Container "

        ''' <summary>
        ''' Gets called whenever a child group adds rows
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ContainerRowsAdded(ByVal items As RowCollection)

            Dim a As RowGroupRowsAddedEventArgs
            Dim r As RowCollection

            If Me._collectRowsFromChildGroups AndAlso Not Me._collection Is Nothing Then

                ' collect the rows that were not yet part of this group
                r = New RowCollection

                If Not items Is Nothing Then

                    For Each row As Row In items

                        ' Depends on the snapshot that UpdateCachedRows took at the start of the
                        ' change, since this reads _rows without checking for Nothing.
                        If Not Me._rows.Contains(row) Then

                            r.Add(row)

                        End If

                    Next

                End If

                ' clear cached rows
                Me._rows = Nothing

                If r.Count > 0 Then

                    ' create event args
                    a = New RowGroupRowsAddedEventArgs(Me, r)

                    Me._collection.Model.OnRowGroupRowsAdded(a)

                    If Me.HasParentGroup Then

                        Me.ParentGroup.ContainerRowsAdded(r)

                    End If

                    If Me._raiseEvents Then

                        ' raise event
                        RaiseEvent RowGroupRowsAdded(Me, a)

                    End If

                End If

            End If

            ' The ungrouped child is refreshed even when this group does not collect rows or none
            ' of the rows were new here.
            If Not Me._ungrouped Is Nothing Then

                Me._ungrouped.HandleParentGroupChanged()

            End If

        End Sub

        ''' <summary>
        ''' Gets called whenever a child group removes rows
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub ContainerRowsRemoved()

            Dim a As RowGroupRowsRemovedEventArgs

            Dim r As RowReadOnlyCollection
            Dim r2 As RowCollection

            If Me._collectRowsFromChildGroups AndAlso Not Me._collection Is Nothing Then

                ' get the current rows
                r = Me.Rows

                ' collect the cached rows that are no longer part of this group
                r2 = New RowCollection

                If Not Me._rows Is Nothing Then

                    ' When no snapshot exists, nothing is reported as removed, though the
                    ' ungrouped child is still refreshed below.
                    For Each row As Row In Me._rows

                        If Not r.Contains(row) Then

                            r2.Add(row)

                        End If

                    Next

                End If

                ' clear cached rows
                Me._rows = Nothing

                If r2.Count > 0 Then

                    ' create event args
                    a = New RowGroupRowsRemovedEventArgs(Me, r2)

                    Me._collection.Model.OnRowGroupRowsRemoved(a)

                    If Me.HasParentGroup Then

                        Me.ParentGroup.ContainerRowsRemoved()

                    End If

                    If Me._raiseEvents Then

                        ' raise event
                        RaiseEvent RowGroupRowsRemoved(Me, a)

                    End If

                End If

            End If

            ' Checks IsDisposed as well, because this can run during Dispose after the ungrouped
            ' child has already been disposed.
            If Not Me._ungrouped Is Nothing AndAlso
                Not Me._ungrouped.IsDisposed Then

                Me._ungrouped.HandleParentGroupChanged()

            End If

        End Sub

#End Region

#Region " Model "

        ''' <summary>
        ''' Forwards the model's row-added event to an overridable hook. The base hook does nothing,
        ''' so only subclasses react.
        ''' </summary>
        Private Sub Model_RowAdded(ByVal sender As Model, ByVal e As RowAddedEventArgs) Handles _model.RowAdded
            Me.HandleRowAdded(e)
        End Sub


        ''' <summary>
        ''' Forwards cell value changes to an overridable hook. It does nothing in the base class.
        ''' </summary>
        Private Sub Model_CellValueChanged(ByVal sender As Model, ByVal e As CellValueChangeEventArgs) Handles _model.CellValueChanged
            Me.HandleCellValueChanged(e)
        End Sub

#End Region

        Protected Overridable Sub HandleRowAdded(ByVal e As RowAddedEventArgs)

        End Sub

        Protected Overridable Sub HandleCellValueChanged(ByVal e As CellValueChangeEventArgs)

        End Sub

#End Region

#Region " Private Functions "

#Region " Classification "


        ''' <summary>
        ''' A row is allowed only if every category found along the classification's chain, from
        ''' this classification up to the root, accepts it. The first refusal returns False.
        ''' </summary>
        Private Function GetIsRowAllowedByClassification(ByVal classification As ClassificationBase,
                                                         ByVal item As Row) As Boolean

            Dim c As RowGroupCategory = Nothing

            ' check the category of this classification, if any
            If Me._collection.Model.GroupCategories.TryGetCategory(classification, c) Then

                If Not c.IsRowAllowed(item) Then
                    Return False
                End If

            End If

            If classification.HasParent Then

                Return Me.GetIsRowAllowedByClassification(classification.Parent, item)

            Else
                Return True

            End If

        End Function

        ''' <summary>
        ''' Tries the parent chain first, so the topmost classification whose category holds unique
        ''' rows wins. Example: for Root &gt; Wall &gt; Outer with unique categories on Root and
        ''' Wall, Root's category is returned.
        ''' </summary>
        Private Function DetermineCategoryAndClassification(ByVal classification As ClassificationBase,
                                                            ByRef category As RowGroupCategory) As Boolean

            Dim c As RowGroupCategory = Nothing

            ' try the parent classification first
            If classification.HasParent AndAlso
                Me.DetermineCategoryAndClassification(classification.Parent, category) Then

                Return True

            End If

            ' try to get an associated category containing unique rows for this classification
            If Me._collection.Model.GroupCategories.TryGetCategory(classification, c) AndAlso
                c.ContainsUniqueRows Then

                category = c

                Return True

            End If

            Return False

        End Function

        Private Sub HandleRowsAdded(ByVal rows As RowCollection, ByVal source As RowGroupBase, ByVal category As RowGroupCategory, ByVal removed As RowGroupsRemovedRows)

            Me.HandleRowsAdded(rows, source, category.Classification, removed)

        End Sub

        ''' <summary>
        ''' Applies the rule to every group with this classification, then to the groups of each
        ''' child classification. This covers the whole classification subtree under the category.
        ''' </summary>
        Private Sub HandleRowsAdded(ByVal rows As RowCollection, ByVal source As RowGroupBase, ByVal classification As ClassificationBase, ByVal removed As RowGroupsRemovedRows)

            For Each g As RowGroupBase In Me._collection.Model.Groups.GetGroupsByClassification(classification, False)

                Me.HandleRowsAdded(rows, source, g, removed)

            Next

            If Not classification.HasChildren Then
                Return
            End If

            For Each c As ClassificationBase In classification.Children
                Me.HandleRowsAdded(rows, source, c, removed)
            Next

        End Sub

        ''' <summary>
        ''' The source group itself keeps its rows, but its child groups are still visited. A manual
        ''' descendant of the source therefore loses the rows too.
        ''' </summary>
        Private Sub HandleRowsAdded(ByVal rows As RowCollection, ByVal source As RowGroupBase, ByVal group As RowGroupBase, ByVal removed As RowGroupsRemovedRows)

            Dim removedRows As RowReadOnlyCollection

            ' ignore when group is the source group
            If Not group = source Then

                ' if manual group, remove rows
                If group.GroupType = RowGroupType.Manual Then

                    ' Only manual groups give rows up. Other group types in the category keep
                    ' theirs.
                    removedRows = DirectCast(group, ManualRowGroup).RemoveRows(rows)

                    If removedRows.Count > 0 Then

                        removed.Add(group, removedRows)

                    End If

                End If

            End If

            If group.HasChildGroups Then

                For Each g As RowGroupBase In group.ChildGroups

                    ' Recurses through the child groups, so nested groups under a matched group
                    ' are handled even if their own classification differs.
                    Me.HandleRowsAdded(rows, source, g, removed)

                Next

            End If

        End Sub

#End Region

#End Region

#Region " Interface Implementations "

#Region " Equality "

        ''' <summary>
        ''' Nothing equals only Nothing. Otherwise Equals is used, which throws
        ''' ObjectDisposedException when the left group is disposed.
        ''' </summary>
        Public Overloads Shared Operator =(ByVal left As RowGroupBase, ByVal right As RowGroupBase) As Boolean

            If left Is Nothing Then
                Return right Is Nothing
            End If

            Return left.Equals(right)

        End Operator




        ''' <summary>
        ''' Compares ids only, so a clone made by CloneFrom equals its source.
        ''' </summary>
        Public Overloads Function Equals(ByVal obj As RowGroupBase) As Boolean
            Me.RequireNotDisposed()

            If obj Is Nothing Then
                Return False
            End If

            Return Me._groupId = obj._groupId

        End Function

#End Region

#Region " IDisposable "

        Private _disposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        ''' <summary>
        ''' Marks the group disposed and drops its references without detaching it from its parent,
        ''' leaving the collection or raising any event. The caller handles those links.
        ''' </summary>
        Friend Sub DisposeWithoutNotification()

            If Me.IsDisposed Then
                Return
            End If

            ' set disposed flag
            Me._disposed = True

            Me.HandleBaseDisposing()

            Me._rowsLocal = Nothing
            Me._model = Nothing
            Me._collection = Nothing
            Me._parentGroup = Nothing
            Me._allChildGroups = Nothing
            Me._groupProperties = Nothing

        End Sub


        ''' <summary>
        ''' Order matters here. The parent snapshot and the event arguments are taken while the
        ''' group is still intact, the group is then detached and emptied, and the notifications
        ''' come last.
        ''' </summary>
        Friend Overloads Sub Dispose(ByVal affectModel As Boolean)

            Dim args As RowGroupRemovedEventArgs
            Dim children As List(Of RowGroupBase)
            Dim oldParent As RowGroupBase

            args = Nothing
            oldParent = Nothing

            If Me.IsDisposed Then
                Return
            End If

            ' get old parent and update its cached rows
            If Not Me.ParentGroup Is Nothing Then

                oldParent = Me.ParentGroup
                ' Snapshots the old parent's collected rows now, so the ContainerRowsRemoved call
                ' at the end can work out which rows this group's removal took away.
                oldParent.UpdateCachedRows()

            End If

            ' create event args
            If Not Me._collection Is Nothing AndAlso Not Me._collection.Model Is Nothing Then

                ' Built before the disposed flag is set, because the Classification getter throws
                ' once the group is disposed.
                args = New RowGroupRemovedEventArgs(Me.Key, Me.Classification, Me.LocalRows, Me.ParentGroup)

            End If

            ' dispose child groups
            If affectModel Then

                ' Copies the children into a list first, because disposing a child detaches it
                ' from _allChildGroups, and changing a HashSet during For Each would throw.
                children = New List(Of RowGroupBase)

                For Each child As RowGroupBase In Me._allChildGroups
                    children.Add(child)
                Next

                For Each child As RowGroupBase In children
                    child.Dispose()
                Next

            End If

            ' remove from parents child collection
            Me.SetParentGroupInternal(Nothing)

            ' remove from model
            If Not Me._collection Is Nothing Then

                Me._collection.Remove(Me.Key)

            End If

            Me.HandleBaseDisposing()

            Me._allChildGroups = Nothing

            Me._groupProperties = Nothing

            Me._parentGroup = Nothing

            Me._rowsLocal = Nothing

            Me._model = Nothing

            ' set disposed flag
            Me._disposed = True

            ' The collection reference is still held here so the model can be told. It is cleared
            ' right after.
            If Not args Is Nothing Then

                Me._collection.Model.OnRowGroupRemoved(args)

            End If

            Me._collection = Nothing

            ' notify old parent that rows were removed
            If Not oldParent Is Nothing Then

                oldParent.ContainerRowsRemoved()

            End If

        End Sub

        ''' <summary>
        ''' Called at the start of most public members. The exception message is the full name of
        ''' the runtime type, not of RowGroupBase.
        ''' </summary>
        Private Sub RequireNotDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

        Public Event Disposed As DisposedEventHandler

#End Region

#End Region

#Region " Delegates "


#End Region

    End Class
End Namespace
