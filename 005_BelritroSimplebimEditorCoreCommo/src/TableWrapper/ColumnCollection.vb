' Holds table wrapper columns in a dictionary keyed by each column's string Key, plus a second
' index from integer table-column or column-view keys to the column that first claimed them. Add
' and Remove keep both maps in step. Refresh rebuilds the non-special columns from the row group
' property definitions gathered for a classification and model. The two name overrides are stored
' here and pushed into special columns both when they are set and when a matching column is added
' later.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace TableWrapper

    Public Class ColumnCollection
        Implements IEnumerable(Of Column)

        ''' <summary>
        ''' Primary store; enumeration and Remove both rely on the column's Key, and enumeration
        ''' order follows this dictionary's Values.
        ''' </summary>
        Private _dict As Dictionary(Of String, Column)
        ''' <summary>
        ''' Each integer key points to the first column registered for it; a later column with the
        ''' same key never replaces that entry.
        ''' </summary>
        Private _tableColumnToWrapperMap As Dictionary(Of Integer, Column)

        ''' <summary>
        ''' Kept so that columns added after the override was set still receive it.
        ''' </summary>
        Private _groupNameColumnNameOverride As String
        Private _groupCountColumnNameOverride As String


        Public Overloads Sub Add( _
            ByVal item As Column _
        )

            ' Dictionary.Add throws on a duplicate Key before the second index is touched, so a
            ' failed add leaves both maps unchanged.
            _dict.Add(item.Key, item)

            ' Add item to the tableColumn to column wrapper map
            If item.HasTableColumn Then
                ' A column with a table column is indexed only by that key; its group column views
                ' are used only when it has no table column.
                AddToTableColumnToWrapperMapIfMissing(item.TableColumn.KeyValue, item)
            Else
                If item.HasGroupColumn Then
                    For Each cv As ColumnView In item.GroupColumn.ColumnViews
                        AddToTableColumnToWrapperMapIfMissing(cv.KeyValue, item)
                    Next
                End If

            End If

            If item.IsSpecial Then

                Select Case item.Special
                    Case ColumnWrapperSpecialColumn.GroupRowCount
                        item.GroupCountColumnNameOverride = _groupCountColumnNameOverride
                    Case ColumnWrapperSpecialColumn.GroupName
                        item.GroupNameColumnNameOverride = _groupNameColumnNameOverride

                End Select

            End If

        End Sub

        Public Overloads Function Remove( _
                    item As Column _
                ) As Boolean

            ' Index entries are cleared only when the column was actually in the primary
            ' dictionary; an unknown column returns False and changes nothing.
            If _dict.Remove(item.Key) Then

                If item.HasTableColumn Then
                    ' Only entries this column owns are removed. Example: A and B both carry key 5
                    ' and A was added first, so 5 maps to A; removing B leaves 5 mapped to A.
                    RemoveFromTableColumnToWrapperMapIfOwned(item.TableColumn.KeyValue, item)
                Else
                    If item.HasGroupColumn Then

                        For Each cv As ColumnView In item.GroupColumn.ColumnViews
                            RemoveFromTableColumnToWrapperMapIfOwned(cv.KeyValue, item)
                        Next

                    End If

                End If

                Return True
            End If

            Return False
        End Function


        Private Overloads Sub AddToTableColumnToWrapperMapIfMissing( _
            ByVal key As Integer, _
            ByVal item As Column _
        )
            ' First writer wins, matching the ownership check used on removal.
            If _tableColumnToWrapperMap.ContainsKey(key) Then Exit Sub
            _tableColumnToWrapperMap.Add(key, item)
        End Sub

        Private Sub RemoveFromTableColumnToWrapperMapIfOwned( _
            ByVal key As Integer, _
            ByVal item As Column _
        )
            Dim owner As Column = Nothing
            If _tableColumnToWrapperMap.TryGetValue(key, owner) AndAlso owner Is item Then
                _tableColumnToWrapperMap.Remove(key)
            End If
        End Sub

        Public Overloads Function TryGetValue( _
            ByVal key As String, _
            ByRef item As Column _
        ) As Boolean
            Return _dict.TryGetValue(key, item)
        End Function

        Public Overloads Function TryGetValue( _
        ByVal key As ColumnKey, _
        ByRef item As Column _
        ) As Boolean
            ' Looks up through the integer index, so a column is found by its table column or by
            ' any group column view it claimed, not by its string Key.
            Return _tableColumnToWrapperMap.TryGetValue(key.Value, item)
        End Function


        Public Property GroupNameColumnNameOverride As String
            Get
                Return _groupNameColumnNameOverride
            End Get
            Set(value As String)
                ' Existing GroupName special columns are updated first, then the value is stored
                ' for future Add calls.
                For Each column In Me
                    If column.IsSpecial AndAlso column.Special = ColumnWrapperSpecialColumn.GroupName Then
                        column.GroupNameColumnNameOverride = value
                    End If
                Next

                _groupNameColumnNameOverride = value
            End Set
        End Property

        Public Property GroupCountColumnNameOverride As String
            Get
                Return _groupCountColumnNameOverride
            End Get
            Set(value As String)
                ' The same pattern applies to GroupRowCount special columns.
                For Each column In Me
                    If column.IsSpecial AndAlso column.Special = ColumnWrapperSpecialColumn.GroupRowCount Then
                        column.GroupCountColumnNameOverride = value
                    End If
                Next

                _groupCountColumnNameOverride = value
            End Set
        End Property

        Public Sub Refresh( _
            ByVal groupCategoryClassification As ClassificationBase, _
            ByVal columnFilterHide As List(Of String), _
            ByVal modelView As Developer.Core.DataCube.DataModelView.ModelView _
        )
            Dim presentRowGroupProperties As New Dictionary(Of IdentityBase, RowGroupPropertyDefinition)()

            ' Fills the dictionary with the group property definitions for this classification and
            ' model, keyed by identity.
            Helpers.GroupHelper.CollectGroupPropertyDefinitions(groupCategoryClassification, modelView.Model, presentRowGroupProperties)

            Dim toRemove As New List(Of Column)()

            ' Columns are collected first and removed afterwards, because Remove changes _dict
            ' while it is being enumerated.
            For Each column In Me
                ' Special columns are always kept; other columns are kept only if their identity
                ' is still among the collected definitions.
                If column.IsSpecial OrElse presentRowGroupProperties.ContainsKey(column.Identity) Then Continue For
                toRemove.Add(column)
            Next

            For Each column In toRemove
                Remove(column)
            Next

            For Each rowGroupPropertyDefinition In presentRowGroupProperties.Values
                ' No column is made for reference definitions or for definitions whose SourceKey
                ' is listed in columnFilterHide.
                If rowGroupPropertyDefinition.IsReference Then Continue For
                If columnFilterHide.Contains(rowGroupPropertyDefinition.Identity.SourceKey) Then Continue For

                Dim columnPurgeCheck As New Column(rowGroupPropertyDefinition, modelView)

                ' A newly built column is skipped when the collection already holds an equal one,
                ' so surviving columns are not duplicated.
                If Me.Contains(columnPurgeCheck) Then Continue For

                Add(columnPurgeCheck)
            Next
        End Sub

        Public Sub PurgePlaceholderColumns()
            Dim toRemove As New List(Of Column)()

            ' Placeholders are gathered before removal for the same enumeration reason as in
            ' Refresh.
            For Each columnPurgeCheck In _dict

                If columnPurgeCheck.Value.IsPlaceholder Then
                    toRemove.Add(columnPurgeCheck.Value)
                End If
            Next

            For Each column In toRemove
                Remove(column)
            Next
        End Sub

        Public Overloads Function GetEnumerator() As IEnumerator(Of Column) Implements IEnumerable(Of Column).GetEnumerator
            Return _dict.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' The non-generic enumerator delegates to the typed one.
        ''' </summary>
        Private Overloads Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function


    End Class


End Namespace
