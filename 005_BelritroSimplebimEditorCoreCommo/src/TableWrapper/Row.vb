' Presents either a single table row view or a group of row views as one row, so callers can read
' keys, cells, the owning model and the underlying rows without checking which kind they hold.
' Each constructor fills one of the two sources. Members that test HasTableRow first use the
' single row while it is set and not disposed, and otherwise fall back to the group.
' TryGetCellValue resolves a Column wrapper against the row's cells, or against the group's
' special values and group properties. Equality and hashing use Key alone, and after Dispose most
' members throw ObjectDisposedException.
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace TableWrapper
    Public Class Row
        Implements IDisposable
        Implements IEquatable(Of Row)

        Private _tableRow As RowView
        ''' <summary>
        ''' Refresh can replace this field. If both fields end up set, members that test HasTableRow
        ''' first use the row view.
        ''' </summary>
        Private _tableRowGroup As RowViewGroup
        Private _disposed As Boolean

        Public Sub New(row As RowView)
            _tableRow = row
        End Sub

        Public Sub New(group As RowViewGroup)
            _tableRowGroup = group
        End Sub


        ''' <summary>
        ''' Returns the key of the given RowView.
        ''' </summary>
        Public Shared Function GetKeyForTableRow(ByVal item As RowView) As Integer
            Return item.KeyValue
        End Function

        ''' <summary>
        ''' Returns the key of the given RowViewGroup.
        ''' </summary>
        Public Shared Function GetKeyForTableRowGroup(ByVal item As RowViewGroup) As Integer
            Return item.Key.Value
        End Function

        Public ReadOnly Property Key As Integer
            Get
                CheckDisposed()
                ' A wrapper whose row view has been disposed is keyed by its group instead.
                If HasTableRow Then
                    Return GetKeyForTableRow(_tableRow)
                Else
                    Return GetKeyForTableRowGroup(_tableRowGroup)
                End If
            End Get
        End Property


        Public ReadOnly Property HasTableRow As Boolean
            Get
                CheckDisposed()
                Return _tableRow IsNot Nothing AndAlso Not _tableRow.IsDisposed
            End Get
        End Property

        Public ReadOnly Property TableRow As RowView
            Get
                CheckDisposed()
                ' Returns Nothing for a disposed view as well as a missing one, so this agrees
                ' with HasTableRow.
                If _tableRow Is Nothing Then Return Nothing
                If _tableRow.IsDisposed Then Return Nothing
                Return _tableRow
            End Get
        End Property

        Public ReadOnly Property HasTableRowGroup As Boolean
            Get
                CheckDisposed()
                Return _tableRowGroup IsNot Nothing AndAlso Not _tableRowGroup.IsDisposed
            End Get
        End Property

        Public ReadOnly Property TableRowGroup As RowViewGroup
            Get
                CheckDisposed()
                If _tableRowGroup Is Nothing Then Return Nothing
                If _tableRowGroup.IsDisposed Then Return Nothing
                Return _tableRowGroup
            End Get
        End Property

        ''' <summary>
        ''' A single row becomes a one-element read-only collection. A group yields only its
        ''' filtered-in rows.
        ''' </summary>
        Public ReadOnly Property TableRows As RowViewReadOnlyCollection
            Get
                If HasTableRow Then
                    Return New RowViewCollection(TableRow).AsReadOnly
                End If
                Return TableRowGroup.FilteredInRows
            End Get
        End Property

        Public ReadOnly Property ModelView As DataModelView.ModelView
            Get
                CheckDisposed()
                If HasTableRow Then
                    Return _tableRow.Table.ModelView
                End If
                Return _tableRowGroup.ModelView
            End Get
        End Property

        Public ReadOnly Property Model As Model
            Get
                CheckDisposed()
                Return ModelView.Model
            End Get
        End Property

        ''' <summary>
        ''' This property can still be read after Dispose. Because Dispose clears both fields, a
        ''' disposed wrapper reports True, as does one constructed with Nothing.
        ''' </summary>
        Public ReadOnly Property IsSourceDisposed As Boolean
            Get
                If _tableRow IsNot Nothing Then
                    Return _tableRow.IsDisposed
                End If
                If _tableRowGroup IsNot Nothing Then
                    Return _tableRowGroup.IsDisposed
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds a new collection on each call, filled either with the single row or with the
        ''' group's filtered-in rows.
        ''' </summary>
        Public Function GetRowViews() As RowViewCollection
            CheckDisposed()
            Dim t As New RowViewCollection
            If HasTableRow Then
                t.Add(_tableRow)
            Else
                t.Add(_tableRowGroup.FilteredInRows)
            End If
            Return t
        End Function

        Public Function TryGetCellValue(ByVal column As Column, ByRef value As CellValueBase) As Boolean
            CheckDisposed()
            Dim cell As Cell = Nothing
            If HasTableRow Then
                ' A column resolves either directly through its table column key, or through a
                ' group column mapped to this row's TableKey. When that mapping fails, the method
                ' returns False.
                If column.HasTableColumn Then
                    cell = TableRow.Cells(column.TableColumn.Key)
                Else
                    If column.HasGroupColumn Then
                        Dim groupColumn As ColumnBase = Nothing
                        If Not column.GroupColumn.TryGetColumnForTable(TableRow.TableKey, groupColumn) Then Return False
                        cell = TableRow.Cells(groupColumn.Key)
                    End If
                End If
                ' A missing or empty cell still returns True with Nothing. In the row branch, True
                ' means the lookup worked, not that a value exists. A column with neither a table
                ' column nor a group column also ends here.
                If cell Is Nothing OrElse Not cell.HasValue Then
                    value = Nothing
                    Return True
                End If
                value = cell.Value
                Return True
            Else
                ' Special columns are computed from the group itself. For example, a group with 3
                ' filtered-in rows gives IntegerValue 3 for GroupRowCount.
                If column.IsSpecial Then
                    Select Case column.Special
                        Case ColumnWrapperSpecialColumn.GroupRowCount
                            value = New CellValues.IntegerValue(TableRowGroup.FilteredInRows.Count)
                            Return True
                        Case ColumnWrapperSpecialColumn.GroupCategory
                            If TableRowGroup.HasClassification Then
                                value = New CellValues.StringValue(TableRowGroup.Classification.Name)
                                Return True
                            End If
                            ' A missing classification counts as success with no value. An
                            ' unrecognised special column returns False instead.
                            value = Nothing
                            Return True
                        Case ColumnWrapperSpecialColumn.GroupName
                            value = New CellValues.StringValue(TableRowGroup.Name)
                            Return True
                        Case Else
                            Return False
                    End Select
                Else
                    ' Other columns are looked up by identity key among the model group's
                    ' properties. Unlike a missing cell in the row branch, a missing property
                    ' returns False.
                    Dim prop As RowGroupProperty = TableRowGroup.ModelGroup.GroupProperties(column.Identity.Key)
                    If prop IsNot Nothing Then
                        value = prop.ResolvedValue
                        Return True
                    End If
                    value = Nothing
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Replaces only the group. It leaves the row view alone and does not check for disposal.
        ''' </summary>
        Public Sub Refresh(ByVal group As RowViewGroup)
            _tableRowGroup = group
        End Sub

        ''' <summary>
        ''' Because only keys are compared, a row-backed wrapper and a group-backed wrapper with the
        ''' same key value are equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As Row) As Boolean Implements IEquatable(Of Row).Equals
            Return Me.Key.Equals(other.Key)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me.Key.GetHashCode
        End Function
#Region " IDisposable Support"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        Protected Sub CheckDisposed()
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

        ''' <summary>
        ''' Safe to call more than once. It only drops the references and does not dispose the
        ''' wrapped views.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Not _disposed Then
                _tableRow = Nothing
                _tableRowGroup = Nothing
                _disposed = True
            End If
        End Sub

#End Region
    End Class
End Namespace
