' Holds a set of row views keyed by each row's integer key, so a row appears at most once however
' it is added. Rows come in directly as views, or from references that the supplied model view
' resolves to in-scope rows. Adds, merges and the set operations all compare rows by key alone, as
' do lookups and equality. Refresh replaces disposed views with current ones from a parent model
' view and drops those that no longer resolve, so it should run once that parent has been rebuilt.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModelView

    Public Class RowViewCollection
        Implements IEnumerable(Of RowView), IEquatable(Of RowViewCollection)

        ''' <summary>
        ''' Maps a row's key value to its view; the key is the only identity used for membership,
        ''' lookup, set operations and equality.
        ''' </summary>
        Private ReadOnly _items As Dictionary(Of Integer, RowView)

#Region "Initialisation"

        Public Sub New()
            _items = New Dictionary(Of Integer, RowView)
        End Sub

        Public Sub New(item As RowView)
            _items = New Dictionary(Of Integer, RowView)
            ' Goes straight to the dictionary: a new, empty collection cannot already hold this
            ' key.
            _items.Add(item.KeyValue, item)
        End Sub

        Public Sub New(items As IEnumerable(Of RowView))

            _items = New Dictionary(Of Integer, RowView)
            For Each item As RowView In items
                ' Goes through Add, so a later view whose key is already present is skipped
                ' silently, not rejected with an exception.
                Add(item)
            Next

        End Sub

        Public Sub New(item As ReferenceValue, ByVal mv As ModelView)

            Dim view As RowView = Nothing
            _items = New Dictionary(Of Integer, RowView)

            ' A reference that doesn't resolve to an in-scope row leaves the collection empty, and
            ' no error is raised.
            If mv.TryGetInScopeRowCore(item.TableKeyValue, item.RowKeyValue, view) Then Add(view)

        End Sub

        Public Sub New(items As IEnumerable(Of ReferenceValue), ByVal mv As ModelView)

            Dim view As RowView = Nothing
            _items = New Dictionary(Of Integer, RowView)

            For Each item As ReferenceValue In items
                ' The shared view variable is reused on each pass; it is added only when the
                ' lookup succeeds, so references that don't resolve are just skipped.
                If mv.TryGetInScopeRowCore(item.TableKeyValue, item.RowKeyValue, view) Then Add(view)
            Next

        End Sub

#End Region

#Region "Properties"

        Default Public ReadOnly Property Item(ByVal key As RowKey) As RowView
            Get
                ' Throws KeyNotFoundException when the row is not in the collection; check
                ' Contains first when the row may be missing.
                Return _items(key.Value)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ref As ReferenceValue) As RowView
            Get
                ' Looks up by the reference's row key only; the table key of the reference is not
                ' checked.
                Return _items(ref.RowKeyValue)
            End Get
        End Property

#End Region

#Region "Public Methods"

#Region "Add / Remove"

        ''' <summary>
        ''' Returns False, leaving the view already stored in place, when a view with the same key
        ''' is present, so the first view added for a key wins.
        ''' </summary>
        Public Function Add(item As RowView) As Boolean
            If Not _items.ContainsKey(item.KeyValue) Then
                _items.Add(item.KeyValue, item)
                Return True
            Else
                Return False
            End If
        End Function

        Public Function Add(items As IEnumerable(Of RowView)) As Boolean
            Dim added As Boolean = False
            For Each item As RowView In items
                ' Keeps looping after a rejected item, so every item is tried; the result is True
                ' if at least one was new.
                If Add(item) Then added = True
            Next
            Return added
        End Function

        Public Function Remove(item As RowView) As Boolean
            Return _items.Remove(item.KeyValue)
        End Function

        Public Function Remove(item As RowKey) As Boolean
            Return _items.Remove(item.Value)
        End Function

        Public Function Remove(item As ReferenceValue) As Boolean
            Return _items.Remove(item.RowKeyValue)
        End Function

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public ReadOnly Property Contains(item As RowView) As Boolean
            Get
                Return _items.ContainsKey(item.KeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(item As RowKey) As Boolean
            Get
                Return _items.ContainsKey(item.Value)
            End Get
        End Property

        Public ReadOnly Property Contains(item As ReferenceValue) As Boolean
            Get
                Return _items.ContainsKey(item.RowKeyValue)
            End Get
        End Property

        Friend ReadOnly Property Contains(itemKeyValue As Integer) As Boolean
            Get
                Return _items.ContainsKey(itemKeyValue)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public ReadOnly Property First As RowView
            Get
                Dim result As RowView = Nothing
                ' Any non-zero count converts to True, so an empty collection returns Nothing
                ' rather than throwing.
                If _items.Count Then
                    ' Returns whichever entry the dictionary enumerates first, which is not tied
                    ' to any row key order.
                    Dim a As KeyValuePair(Of Integer, RowView) = _items.First
                    result = a.Value
                End If
                Return result
            End Get
        End Property

        Function GetModelRows() As RowCollection

            Dim result As New RowCollection

            For Each rowItem In Me
                result.Add(rowItem.ModelRow)
            Next

            Return result

        End Function

#End Region

#Region "Merge set operations"

        ''' <summary>
        ''' Same effect as calling Add for each item, but with no result; existing views keep their
        ''' place for matching keys.
        ''' </summary>
        Public Sub Merge(other As RowViewCollection)
            For Each item As RowView In other
                If _items.ContainsKey(item.KeyValue) Then
                    Continue For
                End If
                _items.Add(item.KeyValue, item)
            Next
        End Sub

        Public Sub Merge(other As IEnumerable(Of RowView))
            For Each item As RowView In other
                If Not _items.ContainsKey(item.KeyValue) Then
                    _items.Add(item.KeyValue, item)
                End If
            Next
        End Sub

#End Region

#Region "Other set operations"

        Public Sub Subtract(other As IEnumerable(Of RowView))
            For Each item As RowView In other
                ' Keys not present are ignored, because Dictionary.Remove just returns False for
                ' them.
                _items.Remove(item.KeyValue)
            Next
        End Sub

        ''' <summary>
        ''' Keeps only the rows whose keys also appear in the other collection, changing this
        ''' instance in place.
        ''' </summary>
        Public Sub Intersect(other As RowViewCollection)

            Dim result As New RowViewCollection

            For Each item As RowView In Me
                ' Rows shared with the other collection stay; each row that isn't shared is
                ' gathered so it can be removed after the loop.
                If other.Contains(item) Then Continue For
                result.Add(item)
            Next

            ' Removal runs in a second pass because removing from _items while enumerating it
            ' would make the enumerator throw.
            For Each item As RowView In result
                _items.Remove(item.KeyValue)
            Next

        End Sub

#End Region

        ''' <summary>
        ''' The copy has its own dictionary, so later adds or removes on either collection don't
        ''' affect the other.
        ''' </summary>
        Function Clone() As RowViewCollection

            Dim result As New RowViewCollection
            For Each item As RowView In Me
                result.Add(item)
            Next

            Return result

        End Function

        Function GetApplicableTableViews() As TableViewCollection
            Return New TableViewCollection(Me)
        End Function

        Public Function AsReadOnly() As RowViewReadOnlyCollection
            Return New RowViewReadOnlyCollection(Me)
        End Function

        ''' <summary>
        ''' For each disposed view, looks the row up again in the parent through the view's
        ''' Reference, using the filtered-in rows when filteredInOnly is True and the in-scope rows
        ''' otherwise. A found row replaces the stored view under the same key, and a row not found
        ''' is removed. Views that are not disposed stay as they are.
        ''' </summary>
        Public Sub Refresh(ByVal parent As ModelView, ByVal filteredInOnly As Boolean)

            ' Both lists are created only when first needed and applied after the loop, because
            ' changing _items during its own enumeration would throw.
            Dim newItems As Dictionary(Of Integer, RowView) = Nothing

            Dim formerKeys As List(Of Integer) = Nothing

            For Each kvp In _items
                Dim view As RowView = kvp.Value
                If view.IsDisposed Then
                    Dim inScopeRow As RowView = Nothing
                    Select Case filteredInOnly
                        Case True
                            If parent.TryGetFilteredInRow(view.Reference, inScopeRow) Then
                                If newItems Is Nothing Then newItems = New Dictionary(Of Integer, RowView)
                                newItems.Add(kvp.Key, inScopeRow)
                            Else
                                If formerKeys Is Nothing Then formerKeys = New List(Of Integer)
                                formerKeys.Add(kvp.Key)
                            End If
                        Case Else
                            If parent.TryGetInScopeRow(view.Reference, inScopeRow) Then
                                If newItems Is Nothing Then newItems = New Dictionary(Of Integer, RowView)
                                newItems.Add(kvp.Key, inScopeRow)
                            Else
                                If formerKeys Is Nothing Then formerKeys = New List(Of Integer)
                                formerKeys.Add(kvp.Key)
                            End If
                    End Select
                End If
            Next

            If newItems IsNot Nothing Then
                For Each kvp In newItems
                    ' Assigning by index overwrites the entry under the existing key, so the
                    ' collection's size stays the same at this step.
                    Me._items(kvp.Key) = kvp.Value
                Next
            End If

            If formerKeys IsNot Nothing Then
                For Each key In formerKeys
                    Me._items.Remove(key)
                Next
            End If

        End Sub

#End Region

#Region "Enumeration"

        Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            ' Enumerates the stored views in dictionary order; changing the collection during a
            ' For Each over it makes the enumerator throw.
            Return Me._items.Values.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#Region "Equality"

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is RowViewCollection Then
                Return Equals(DirectCast(obj, RowViewCollection))
            Else
                Return False
            End If
        End Function

        Public Overloads Function Equals(ByVal other As RowViewCollection) As Boolean Implements System.IEquatable(Of RowViewCollection).Equals
            ' Matching counts plus every key of this collection being found in the other means
            ' both hold exactly the same set of row keys.
            If other Is Nothing OrElse other.Count <> Me.Count Then
                Return False
            Else
                For Each key In Me._items.Keys
                    ' Only keys are compared, so two collections holding different view objects
                    ' for the same rows are equal.
                    If other._items.ContainsKey(key) = False Then
                        Return False
                    End If
                Next
                Return True
            End If
        End Function

#End Region

    End Class

End Namespace
