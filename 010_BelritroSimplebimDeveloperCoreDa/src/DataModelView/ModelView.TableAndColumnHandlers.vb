' Keeps a model view's in-scope tables and columns in step with changes to the underlying model.
' When a table is added or its type, descriptiveness or classification changes, GetNewTable is
' asked for a view, and whether it returns one decides if the table's view is added, kept or
' removed. Column additions and removals go to the owning table's view, and only when that table
' is in scope. Model change events are passed on to dependency resolution.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView

    Partial Public MustInherit Class ModelView : Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

        Private _modelRevision As Integer
        Private _inScopeTables As ModelViewInscopeTableCollection
        Private _filteredInTables As ModelViewFilteredInTableCollection
        Private _tableClassifications As TableViewClassificationCollection
        Private _aliases As Dictionary(Of Integer, Integer)
        Private _classificationLookupCache As Dictionary(Of Integer, Integer)
        Private _groups As ModelViewInScopeGroupCollection
        Private _filteredInGroups As ModelViewFilteredInGroupCollection
        Private _maxUnit As Integer

#Region " Reload logic "




#End Region

#Region " Forward Model Change Events "

        Friend Sub forwardModelChangeEvent(ByVal e As ModelChangeEventArgs)
            ' Hands the resolver a new ModelChangeEventArgs built from e, not e itself.
            Me.ResolveModelChangeDependencies(New ModelChangeEventArgs(e))
        End Sub


#End Region

#Region " ModelTableCollection Change Events "

        Friend Sub HandleTableAdded(ByVal e As Table)
            ' A Nothing result means the table does not belong in this view, so nothing is added.
            Dim v As TableView = Me.GetNewTable(e)
            If v IsNot Nothing Then Me.InScopeTables.Add(v)
        End Sub

        Friend Sub HandleTableKeyRemoved(ByVal e As Identification.TableKey)
            ' The removal is done by key value alone, because only the key is given.
            Me.InScopeTables.Remove(e.Value)
        End Sub

#End Region

#Region " TableCollection Change Events "

        ''' <summary>
        ''' These four table handlers ignore their second argument and all re-check the table the
        ''' same way.
        ''' </summary>
        Friend Sub HandleTableRaisedTypeOrDescriptivenessChanged(ByVal e As Table, ByVal a As Identification.IdentityBase)
            Me.handleTableTypeChanged(e)
        End Sub

        Friend Sub HandleTableTypeChanged(ByVal e As Table, ByVal a As Identification.IdentityBase)
            Me.handleTableTypeChanged(e)
        End Sub

        Friend Sub HandleTableClassificationChanged(ByVal e As Table, ByVal a As Identification.ClassificationBase)
            Me.handleTableTypeChanged(e)
        End Sub

        Friend Sub HandleTableUsedToClassifyChanged(ByVal e As Table, ByVal a As Identification.ClassificationBase)
            Me.handleTableTypeChanged(e)
        End Sub

        Private Sub handleTableTypeChanged(ByVal t As Table)
            Dim tv As TableView = Nothing
            ' The candidate view is built first because whether it is Nothing is the scope test.
            ' In scope and Nothing gives removal. Not in scope with a view gives addition. In
            ' scope with a view leaves the existing view in place and drops the candidate.
            tv = Me.GetNewTable(t)
            If Me.InScopeTables.Contains(t.Key) Then
                If tv IsNot Nothing Then
                    ' The existing in-scope view is kept; whether it is filtered in follows
                    ' TableFilteringAllows (FilteredInTables filters the in-scope tables with it).
                Else
                    Me.InScopeTables.Remove(t.KeyValue)
                End If
            Else
                If tv IsNot Nothing Then
                    Me.InScopeTables.Add(tv)
                End If
            End If
        End Sub
#End Region

#Region " Column(Base) Collection Change Events "

        Friend Sub HandleColumnBaseAdded(ByVal e As ColumnBase)
            Dim tv As TableView = Nothing
            ' When this lookup returns no view, the column is ignored.
            tv = Me.InScopeTables(e.Table.KeyValue)

            If tv IsNot Nothing Then
                tv.AddColumnView(e)
            End If
        End Sub

        Friend Sub HandleColumnBaseKeyRemoved(ByVal tK As Identification.TableKey, ByVal e As Identification.ColumnKey)
            Dim tv As TableView = Nothing
            Dim cv As ColumnView = Nothing
            ' Both lookups must succeed before Remove is called. The column view found here is not
            ' otherwise used.
            If Me.InScopeTables.TryGetTable(tK.Value, tv) Then
                If tv.InScopeColumns.TryGetColumn(e.Value, cv) Then
                    tv.InScopeColumns.Remove(e.Value)
                End If
            End If

        End Sub

        ''' <summary>
        ''' These four column handlers ignore their second argument and share one re-evaluation
        ''' path.
        ''' </summary>
        Friend Sub HandleColumnBaseRaisedTypeOrDescriptivenessChanged(e As ColumnBase, a As Identification.IdentityBase)
            Me.handleColumnTypeChanged(e)
        End Sub

        Friend Sub HandleColumnBaseTypeChanged(e As ColumnBase, a As Identification.IdentityBase)
            Me.handleColumnTypeChanged(e)
        End Sub

        Friend Sub HandleColumnBaseClassificationChanged(e As ColumnBase, a As Identification.ClassificationBase)
            Me.handleColumnTypeChanged(e)
        End Sub

        Friend Sub HandleColumnBaseUsedToClassifyChanged(e As ColumnBase, a As Identification.ClassificationBase)
            Me.handleColumnTypeChanged(e)
        End Sub

#End Region

    End Class

End Namespace
