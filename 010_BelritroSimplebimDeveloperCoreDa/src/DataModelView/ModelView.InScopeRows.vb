' Looks up row views among the model view's in-scope tables, disposes the in-scope column views of
' its tables, and reads a colour from the 3D appearance override. The public row lookups first
' check disposal and then delegate to Friend core methods keyed by table and row integers. The
' filtered-in lookup builds on the in-scope lookup.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
    Partial Public MustInherit Class ModelView
        Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

        Private _InScopeGroups As ModelViewInScopeGroupCollection
        Private _Appearance3DOverride As Appearance3D

#Region "Rows"








        Public Function TryGetInScopeRow(modelRow As Row, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetInScopeRowCore(modelRow.TableKeyValue, modelRow.KeyValue, row)
        End Function

        ''' <summary>
        ''' Finds the table view by table key, then the row view by row key. Returns False when
        ''' either is missing, and then leaves row unassigned, so callers must test the return value
        ''' rather than the ByRef argument.
        ''' </summary>
        Friend Function TryGetInScopeRowCore(tableKey As Integer, rowKey As Integer, ByRef row As RowView) As Boolean
            Dim tv As TableView = Nothing
            Dim rv As RowView = Nothing
            If _InScopeTables.TryGetTable(tableKey, tv) Then
                rv = tv.InscopeRows(rowKey)
                If rv IsNot Nothing Then
                    row = rv
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public Function TryGetFilteredInRow(modelRow As Row, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetFilteredInRowCore(modelRow.TableKeyValue, modelRow.KeyValue, row)
        End Function


        ''' <summary>
        ''' A row qualifies only if it is in scope and its IsFilteredIn is true. An in-scope row
        ''' that is filtered out gives False, the same as an absent row, and row stays unassigned.
        ''' </summary>
        Friend Function TryGetFilteredInRowCore(tableKey As Integer, rowKey As Integer, ByRef row As RowView) As Boolean
            Dim rv As RowView = Nothing
            If TryGetInScopeRowCore(tableKey, rowKey, rv) Then
                If rv.IsFilteredIn Then
                    row = rv
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function



#End Region

#Region "Tables and columns"

        ''' <summary>
        ''' Does nothing once this view is disposed. Otherwise it disposes the in-scope columns of
        ''' each table that is not yet disposed. The IsDisposed checks mean a repeated call skips
        ''' columns that are already disposed.
        ''' </summary>
        Private Sub UpdateInScopeTables()
            Dim disposed = IsDisposed
            If Not disposed Then
                For Each tv In InScopeTables
                    If Not tv.IsDisposed Then
                        For Each cv In tv.InscopeColumns
                            If Not cv.IsDisposed Then
                                cv.Dispose()
                            End If
                        Next
                    End If
                Next
            End If
        End Sub



#End Region

#Region "Groups"




#End Region








        ''' <summary>
        ''' Gives True only when an override exists and defines a colour. No override, or an
        ''' override without a colour, gives False and leaves color untouched.
        ''' </summary>
        Friend Function TryGetOverrideColor(ByRef color As System.Drawing.Color) As Boolean
            CheckDisposed()
            If HasAppearance3DOverride Then
                If Appearance3DOverride.DefinesColor Then
                    color = Appearance3DOverride.Color
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function


    End Class
End Namespace
