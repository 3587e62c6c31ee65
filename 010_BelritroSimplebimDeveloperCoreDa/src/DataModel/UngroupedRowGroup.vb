' Keeps an ungrouped row group whose rows are recomputed lazily, driven by a dirty flag. With a
' parent group, it takes the parent's local rows and removes every row held by the parent's
' grouped descendants. Without a parent, a connected group with a classification joins the
' table-filtered rows of the nearest classification level whose category has a table filter.
' HandleParentGroupChanged only marks the group dirty, while SetNeedsUpdate marks it and
' recomputes at once.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class UngroupedRowGroup
        Inherits RowGroupBase

        Private _needsUpdate As Boolean

#Region "STREAMING"

        Protected Overrides Sub AppendChildToStream(section As StreamSectionWriter)

            Call New StreamSectionWriter(47, section).RK0LduQrmi()
        End Sub


#End Region

#Region "UPDATE-ROW-GROUP-RULES"

        Protected Overrides Sub HandlePrepareReplace(other As RowGroupBase)

        End Sub

#End Region

#Region "PUBLIC-PROPERTIES"

        Public Overrides ReadOnly Property GroupType As RowGroupType
            Get
                Return RowGroupType.Ungrouped
            End Get
        End Property

        Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "UPDATE-ROW-GROUP-RULES"

        Friend Sub SetNeedsUpdate()
            _needsUpdate = True

            UpdateRowsIfNeeded()
        End Sub

        Protected Overrides Sub UpdateRowsIfNeeded()

            Dim rows As RowCollection = Nothing
            Dim category As RowGroupCategory = Nothing

            If _needsUpdate Then
                ' Clearing the flag before computing means a nested call to UpdateRowsIfNeeded
                ' during this update does no second pass.
                _needsUpdate = False

                If (HasParentGroup) Then

                    '== UPDATE: PARENT ROWS THAT NO OTHER CHILD GROUP HOLDS ==========================================================
                    rows = New RowCollection(ParentGroup.LocalRows)

                    ' Example: parent local rows {1,2,3,4}, a grouped child A holding {1,2} and
                    ' A's own child B holding {4} leave {3}.
                    SubtractChildRows(rows, ParentGroup)

                ElseIf HasClassification Then

                    If IsConnected Then

                        '== UPDATE ROWS BASED ON THE FILTERED CATEGORY OF THE CLASSIFICATION ======

                        If (TryGetNamedCategory(Me.Classification, category)) Then

                            rows = New RowCollection()

                            ' Rows from every filtered table are added into the one collection.
                            For Each table In category.GetTableFilter()

                                rows.Add(table.Rows)
                            Next

                        End If

                    End If

                End If

                ' Any path that found nothing (no parent, no classification, not connected, or no
                ' filtered category) ends with an empty collection rather than Nothing.
                If rows Is Nothing Then

                    rows = New RowCollection()

                End If

                SetRowsInternal(rows, False)

            End If
        End Sub

        Private Sub SubtractChildRows(rows As RowCollection, group As RowGroupBase)

            For Each child In group.ChildGroups

                ' Ungrouped children are skipped together with their subtrees, so their rows stay
                ' in the result instead of being removed as claimed.
                If child.GroupType = RowGroupType.Ungrouped Then

                    Continue For
                End If

                rows.Subtract(
                    child.Rows)

                SubtractChildRows(rows, child)

            Next

        End Sub

        ''' <summary>
        ''' Walks up the classification's parent chain and returns the first category that has a
        ''' table filter; a category without one does not stop the search. At the root it returns
        ''' False and leaves category unchanged.
        ''' </summary>
        Private Function TryGetNamedCategory(item As Identification.ClassificationBase, ByRef category As RowGroupCategory) As Boolean
            Dim found As RowGroupCategory = Nothing

            If Model.GroupCategories.TryGetCategory(item, found) AndAlso found.HasTableFilter Then

                category = found

                Return True

            End If

            If item.HasParent Then

                Return TryGetNamedCategory(item.Parent, category)

            End If

            Return False

        End Function

        Friend Overrides Sub HandleParentGroupChanged()
            ' Only marks the rows stale; they are rebuilt the next time UpdateRowsIfNeeded runs.
            _needsUpdate = True

        End Sub


        Protected Overrides Sub HandleChildGroupAdded(item As RowGroupBase)


        End Sub


        Protected Overrides Sub HandleChildGroupRemoved(item As RowGroupBase)



        End Sub

#End Region

#Region "DEBUGGING"

        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Return Me("BASE-GROUP")
            End Get
        End Property

#End Region

#Region "DISPOSE"

        Protected Overrides Sub HandleBaseDisposing()

        End Sub

#End Region


    End Class

End Namespace
