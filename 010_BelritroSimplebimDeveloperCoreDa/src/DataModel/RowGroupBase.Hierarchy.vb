Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModel

    Partial Public MustInherit Class RowGroupBase
        Implements IDisposable

        Private _rows As RowCollection

        ''' <summary>
        ''' Selects how RowCount is computed: local count after refresh, or a recursive count.
        ''' </summary>
        Private _invalidFlag As Boolean

        Private _models As ModelRowGroupCollection

        ''' <summary>
        ''' Gates whether RowGroupClassificationChanged is raised. This is separate from the
        ''' metadata-backed _containsUniqueRows.
        ''' </summary>
        Private _uniqueRows As Boolean

        ''' <summary>
        ''' Nothing means the value has not yet been read from metadata.
        ''' </summary>
        Private _containsUniqueRows As Boolean?

#Region "Rows"

        ''' <summary>
        ''' Returns the number of rows that directly belong to this group's sub-groups (if any exist).
        ''' Note, that this value only correctly implies the relation 
        ''' 
        '''     total row count = sum( HasGroups ? Sum(group_i.RowCount) : 0 , LocalRowCount) 
        ''' 
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property RowCount As Integer
            Get

                Me.CheckDisposed()

                ' With the flag clear, aggregate data is refreshed first and then the local count
                ' is used. Otherwise the count is gathered recursively.
                If _invalidFlag = False Then

                    Me.UpdateRowsIfNeeded()

                    Return _rowsLocal.Count

                Else

                    Return Me.GetRowCountRecursive()

                End If

            End Get

        End Property

        ''' <summary>
        ''' Returns true if the local group owns rows 
        ''' </summary>
        Public ReadOnly Property HasLocalRows As Boolean
            Get

                Return _rowsLocal.Count > 0

            End Get

        End Property

        ''' <summary>
        ''' Returns the locally owned rows
        ''' </summary>
        Public ReadOnly Property LocalRows As RowReadOnlyCollection
            Get

                ' Refresh aggregate data before wrapping _rowsLocal, so callers see current rows.
                Me.UpdateRowsIfNeeded()

                Return New RowReadOnlyCollection(_rowsLocal)

            End Get

        End Property

        ''' <summary>
        ''' Returns the number of rows that are owned by the rowgroup
        ''' </summary>
        Public ReadOnly Property LocalRowCount As Integer
            Get

                Return _rowsLocal.Count

            End Get

        End Property


#End Region

#Region "Classification and Properties"

        ''' <summary>
        ''' Returns whether this row group refers to a classification or not
        ''' </summary>
        Public ReadOnly Property HasClassification As Boolean
            Get

                Me.CheckDisposed()

                Return Not _classification Is Nothing

            End Get

        End Property


        Public ReadOnly Property Metadata As MetadataCollection
            Get

                Me.CheckDisposed()

                Return _metadata
            End Get
        End Property

#End Region

#Region "Ancestor"

        ''' <summary>
        ''' Gets whether the current rowgroup has a parent group or not
        ''' </summary>
        Public ReadOnly Property HasParentGroup As Boolean
            Get

                Me.CheckDisposed()

                Return Not _parentGroup Is Nothing

            End Get

        End Property

        ''' <summary>
        ''' Gets or sets the parent group
        ''' </summary>
        Public Property ParentGroup As RowGroupBase
            Get

                Me.CheckDisposed()

                Return _parentGroup
            End Get
            Set(value As RowGroupBase)

                Me.CheckDisposed()

                ' Assigning the current parent again is a no-op and leaves the child sets
                ' untouched.
                If value Is _parentGroup Then Exit Property
                ' Nothing only detaches the group. This path runs before the ungrouped check, so
                ' ungrouped groups can still be detached.
                If value Is Nothing = True Then

                    SetParentGroupInternal(Nothing)
                    Exit Property

                End If

                ' IsAncestorOf searches this group's whole subtree. If the new parent is one of
                ' its descendants, the tree would loop.
                If Me.IsAncestorOf(value) = True Then Throw New ArgumentException("Cycled reference")
                If TypeOf Me Is UngroupedRowGroup = True Then Throw New ArgumentException("Setting parent on ungrouped rowgroups is not permitted.")

                SetParentGroupInternal(value)

            End Set
        End Property


        ''' <summary>
        ''' Attempts to retrieve the closest ancestor group that is non-null and has a classifications that matches a given reference object
        ''' </summary>
        ''' <param name="classification">The reference classification object</param>
        ''' <param name="item">The ancestor group</param>
        ''' <returns></returns>
        Public Function TryGetAncestorGroup(classification As ClassificationBase, ByRef item As RowGroupBase) As Boolean

            ' The loop steps to the parent before testing, so this group's own classification is
            ' never matched.
            Dim ancestor As RowGroupBase = Me

            Do While ancestor.HasParentGroup = True

                ancestor = ancestor.ParentGroup

                If ancestor.HasClassification = True AndAlso ancestor.Classification.Equals(classification) = True Then

                    item = ancestor

                    Return True

                End If

            Loop

            Return False

        End Function

#End Region

#Region "Children"

        ''' <summary>
        ''' Gets whether the current rowgroup has children or not
        ''' </summary>
        Public ReadOnly Property HasChildGroups As Boolean
            Get

                Me.CheckDisposed()

                Return _allChildGroups.Count > 0

            End Get

        End Property

        ''' <summary>
        ''' Gets a collection of child groups 
        ''' </summary>
        Public ReadOnly Property ChildGroups As RowGroupReadOnlyCollection
            Get

                Me.CheckDisposed()

                If _allChildGroups.Count = 0 Then

                    ' An empty collection is returned instead of Nothing, so callers can enumerate
                    ' without a null check.
                    Return (New RowGroupCollection).AsReadOnly

                Else

                    Return New RowGroupCollection(_allChildGroups).AsReadOnly

                End If

            End Get

        End Property


        Private Sub GetChildGroupsRecursiveInternal(group As RowGroupBase, isRoot As Boolean, result As RowGroupCollection)

            If isRoot = False Then result.Add(group)

            If group.HasChildGroups = True Then

                For Each subGroup As RowGroupBase In group.ChildGroups

                    GetChildGroupsRecursiveInternal(subGroup, False, result)

                Next

            End If

        End Sub


#End Region

#Region "Hierarchical relations"



        Private Function SubObjectOf_Internal(other As RowGroupBase) As Boolean

            Dim isDecendant As Boolean

            If _parentGroup Is Nothing = True Then

                isDecendant = False

            ElseIf _parentGroup.Equals(other) Then

                isDecendant = True

            Else

                ' Each step calls the public method, so every ancestor on the path also runs its
                ' disposal check.
                isDecendant = _parentGroup.IsDecendantOf(other)

            End If

            Return isDecendant

        End Function


        Private Function SuperObjectOf_Internal(other As RowGroupBase) As Boolean

            For Each child As RowGroupBase In _allChildGroups

                ' Every branch of the subtree is walked until a match is found, so the cost grows
                ' with subtree size.
                If child.Equals(other) = True Then Return True
                If child.IsAncestorOf(other) = True Then Return True

            Next

            Return False
        End Function

#End Region

#Region "Siblings"


#End Region

#Region "Row uniqueness"

        Public Property ContainsUniqueRows As Boolean
            Get

                ' The flag is read from metadata once and then cached. Later changes made directly
                ' through Metadata are not seen here.
                If _containsUniqueRows.HasValue = False Then

                    _containsUniqueRows = Me.Metadata.Contains("trueIfAllRowsAreUnique")

                End If

                Return _containsUniqueRows.Value

            End Get
            Set(value As Boolean)

                ' Comparing through the getter loads the cache first, and no metadata write
                ' happens when the value is unchanged.
                If Not Me.ContainsUniqueRows = value Then

                    _containsUniqueRows = value

                    ' False removes the metadata key instead of storing a false value.
                    If _containsUniqueRows = False Then

                        Me.Metadata.RemoveItem("trueIfAllRowsAreUnique")

                    Else

                        Me.Metadata.SetItem("trueIfAllRowsAreUnique")

                    End If

                End If

            End Set
        End Property


#End Region

    End Class

End Namespace
