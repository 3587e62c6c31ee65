Option Infer On

Imports System.Diagnostics
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    ''' <summary>
    ''' A row group that holds the rows which are not held by the other groups of its parent group.
    ''' </summary>
    <DebuggerDisplay("UngroupedRowGroup, Name = {name}")>
    Public Class UngroupedRowGroup
        Inherits RowGroupBase
        Private mUpdateNeeded As Boolean

        ''' <summary>
        ''' The ungrouped child a group creates for itself (RowGroupBase.TryGetUngrouped).
        ''' </summary>
        Friend Sub New(ByVal parentGroup As RowGroupBase, ByVal name As String)
            MyBase.New(name, Nothing, parentGroup.Model)
        End Sub

        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal classification As ClassificationBase)
            MyBase.New(parent, name, classification, parent.Model)
        End Sub

        Protected Overrides Sub AppendChildToStream(section As StreamSectionWriter)

            ' Only an empty section is written.
            Dim s As New StreamSectionWriter(CByte(47), section)
            s.Close()
        End Sub

        Protected Overrides Sub HandlePrepareReplace(other As RowGroupBase)

        End Sub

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

        ''' <summary>
        ''' True while UpdateRows runs (the parent's row changes it triggers must not call it again).
        ''' </summary>
        Friend ReadOnly Property IsUpdating As Boolean
            Get
                Return mIsUpdating
            End Get
        End Property
        Private mIsUpdating As Boolean

        Friend Sub UpdateRows()

            mUpdateNeeded = True
            mIsUpdating = True
            Try
                UpdateRowsIfNeeded()
            Finally
                mIsUpdating = False
            End Try
        End Sub

        Protected Overrides Sub UpdateRowsIfNeeded()

            Dim groupCategory As RowGroupCategory
            Dim rows As RowCollection

            rows = Nothing
            groupCategory = Nothing

            ' Rows are rebuilt only after UpdateRows or a parent change has set the flag.
            If Not mUpdateNeeded Then
                Return
            End If

            ' The flag is cleared before the rows are rebuilt, so a call that re-enters during the
            ' rebuild returns at once.
            mUpdateNeeded = False

            If HasParentGroup Then
                ' the row group is connected to the parent row group. It clones the rows of the 
                ' parent row group and subtracts the rows of all other groups in the parent group
                rows = New RowCollection(ParentGroup.LocalRows)
                Subtract(rows, ParentGroup)
            ElseIf HasClassification AndAlso IsConnected AndAlso TryGetTableCategory(Classification, groupCategory) Then
                ' the row group is connected to the model. It gets its rows from the model-tables
                rows = New RowCollection()
                For Each it As Table In groupCategory.GetTableFilter()
                    rows.Add(it.Rows)
                Next
            End If

            ' With no parent group and no matching category, the group ends up empty.
            If rows Is Nothing Then
                ' use an empty collection
                rows = New RowCollection
            End If

            SetRowsInternal(rows, False)
        End Sub

        Private Sub Subtract(rows As RowCollection, groups As RowGroupBase)

            For Each rg As RowGroupBase In groups.ChildGroups

                ' Ungrouped siblings, including this group itself, are skipped; subtracting their
                ' rows would also remove rows that belong here.
                If rg.GroupType = RowGroupType.Ungrouped Then
                    Continue For
                End If

                rows.Subtract(rg.Rows)
                ' Rows of the sibling's own descendant groups are removed as well, so a row held
                ' at any depth under another group never counts as ungrouped.
                Subtract(rows, rg)
            Next
        End Sub

        Private Function TryGetTableCategory(classification As ClassificationBase, ByRef groupCategory As RowGroupCategory) As Boolean

            Dim category As RowGroupCategory = Nothing

            If Model.GroupCategories.TryGetCategory(classification, category) AndAlso category.HasTableFilter Then
                groupCategory = category
                Return True
            End If

            ' If this classification has no category with a table filter, the nearest ancestor
            ' classification that has one is used.
            If classification.HasParent Then
                Return TryGetTableCategory(classification.Parent, groupCategory)
            End If

            Return False
        End Function

        Friend Overrides Sub HandleParentGroupChanged()

            ' the rows must be updated when the parent group has changed
            mUpdateNeeded = True
        End Sub

        Protected Overrides Sub HandleChildGroupAdded(item As RowGroupBase)

        End Sub

        Protected Overrides Sub HandleChildGroupRemoved(item As RowGroupBase)

        End Sub

        Protected Overrides Sub HandleBaseDisposing()

        End Sub
    End Class
End Namespace
