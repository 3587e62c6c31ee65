' Holds Row wrappers indexed by their integer Key. They are built either from individual table
' rows or from row groups, and a flag records which kind the collection holds. TableRows turns the
' set back into a flat RowViewCollection. Refresh reconciles a group-based set against a new
' RowViewGroupCollection by updating matching rows, dropping missing ones and adding new ones.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace TableWrapper

    Public Class RowCollection
        Implements IEnumerable(Of Row)

        ''' <summary>
        ''' One Row per Key. Enumeration yields this dictionary's values.
        ''' </summary>
        Private _dict As Dictionary(Of Integer, Row)

        Private _hasTableRows As Boolean

        ''' <summary>
        ''' An empty collection cannot infer its kind, so the caller must state it.
        ''' </summary>
        Public Sub New(hasTableRows As Boolean)
            _dict = New Dictionary(Of Integer, Row)
            _hasTableRows = hasTableRows
        End Sub

        Public Sub New(items As IEnumerable(Of RowView))
            _dict = New Dictionary(Of Integer, Row)
            For Each it In items
                Dim r As New Row(it)
                Add(r)
            Next
            _hasTableRows = True
        End Sub

        Public Sub New(items As IEnumerable(Of RowViewGroup))
            _dict = New Dictionary(Of Integer, Row)
            For Each it In items
                Dim r As New Row(it)
                Add(r)
            Next
            _hasTableRows = False
        End Sub

        ''' <summary>
        ''' A duplicate key is ignored silently, so the first Row added for that key is kept.
        ''' </summary>
        Public Sub Add(item As Row)
            If Not _dict.ContainsKey(item.Key) Then
                _dict.Add(item.Key, item)
            End If
        End Sub

        Public Function Remove(item As Row) As Boolean
            Return _dict.Remove(item.Key)
        End Function

        Public Function TryGetValue(key As Integer, ByRef value As Row) As Boolean
            Return _dict.TryGetValue(key, value)
        End Function

        Public ReadOnly Property HasTableRows As Boolean
            Get
                Return _hasTableRows
            End Get
        End Property

        Public ReadOnly Property TableRows As RowViewCollection
            Get
                Dim rvc As New RowViewCollection

                If HasTableRows Then
                    For Each r As Row In Me
                        rvc.Add(r.TableRow)
                    Next
                ElseIf HasGroupRows Then
                    For Each r As Row In Me
                        rvc.Add(r.TableRowGroup.FilteredInRows)
                    Next
                End If

                Return rvc
            End Get
        End Property

        ''' <summary>
        ''' The two kinds exclude each other, so a collection is always exactly one of them.
        ''' </summary>
        Public ReadOnly Property HasGroupRows As Boolean
            Get
                Return Not HasTableRows
            End Get
        End Property

        Public Sub Refresh(groups As RowViewGroupCollection)
            Dim removed As New List(Of Row)
            Dim row As Row
            Dim rvg As RowViewGroup = Nothing
            For Each it As Row In Me
                ' A matched Row is updated in place, which keeps the existing Row objects alive
                ' for callers holding them.
                If groups.TryGetItem(New GroupKey(it.Key), rvg) Then
                    it.Refresh(rvg)
                    Continue For
                End If
                removed.Add(it)
            Next
            ' Removal waits until after the loop because changing a Dictionary while enumerating
            ' it throws.
            For Each it In removed
                Me.Remove(it)
            Next
            ' Groups that have no Row yet are wrapped and added. Add would skip existing keys
            ' anyway.
            For Each rvg In groups
                row = New Row(rvg)
                If Not Me.Contains(row) Then
                    Me.Add(row)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Order follows the Dictionary, which does not guarantee insertion order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return _dict.Values.GetEnumerator
        End Function

        Private Function GetEnumeratorBase() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class
End Namespace
