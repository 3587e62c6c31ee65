Imports System.Collections

Namespace DataModelView

    ''' <summary>
    ''' Kolekce objektu Table view.
    ''' </summary>
    Public NotInheritable Class TableViewCollection
        Implements IEquatable(Of TableViewCollection), IEnumerable(Of TableView)


        ''' <summary>
        ''' Construktor
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Entries are keyed by TableView.KeyValue, so the collection holds at most one view
            ' per table key.
            Me.m_items = New Dictionary(Of Integer, TableView)
        End Sub

        ''' <summary>
        ''' Construktor.
        ''' </summary>
        Public Sub New(ByVal item As TableView)
            MyBase.New()
            Me.m_items = New Dictionary(Of Integer, TableView)
            Me.m_items.Add(item.KeyValue, item)
        End Sub

        ''' <summary>
        ''' Construktor.
        ''' </summary>
        Public Sub New(ByVal items As IEnumerable(Of TableView))
            MyBase.New()
            Me.m_items = New Dictionary(Of Integer, TableView)
            For Each item In items
                ' Dictionary.Add throws ArgumentException on a repeated key value, so a sequence
                ' containing two views with the same key fails construction.
                Me.m_items.Add(item.KeyValue, item)
            Next
        End Sub

        ''' <summary>
        ''' Construktor
        ''' </summary>
        ''' <param name="rows">Radky podle kterych se vytvori kolekce.</param>
        Public Sub New(rows As IEnumerable(Of RowView))
            MyBase.New()
            Me.m_items = New Dictionary(Of Integer, TableView)
            For Each _row In rows
                ' Many rows share one table, so only the first row's table is kept for each key.
                ' Later rows of the same table are skipped rather than throwing.
                If Not Me.Contains(_row.TableKeyValue) Then
                    Me.m_items.Add(_row.TableKeyValue, _row.Table)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Vrati pocet polozek v kolekci.
        ''' </summary>
        ''' <returns>Vrati pocet polozek v kolekci.</returns>
        Public ReadOnly Property Count As Integer
            Get
                Return Me.m_items.Count
            End Get
        End Property

        ''' <summary>
        ''' Vrati true, pokud v kolekci existuje tabulka s danym klicem
        ''' </summary>
        Default Public ReadOnly Property ContainsKey(ByVal key As Identification.TableKey) As Boolean
            Get
                ' This default property returns only whether the key is present, not the
                ' TableView. Use TryGetItem to fetch the view itself.
                Return Me.m_items.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Vrati true, pokud existuje tabulka.
        ''' </summary>
        Public ReadOnly Property Contains(item As TableView) As Boolean
            Get
                ' Membership is decided by key alone. A different instance with the same key value
                ' counts as contained.
                Return Me.m_items.ContainsKey([Item].KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Vrati true, pokud existuje tabulka.
        ''' </summary>
        Public ReadOnly Property Contains(key As Identification.TableKey) As Boolean
            Get
                Return Me.m_items.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Vrati true, pokud existuje tabulka.
        ''' </summary>
        Public ReadOnly Property Contains(keyValue As Integer) As Boolean
            Get
                Return Me.m_items.ContainsKey(keyValue)
            End Get
        End Property

        ''' <summary>
        ''' Prida polozku do kolekce.
        ''' </summary>
        ''' <param name="item">Polozka.</param>
        Public Sub Add(ByVal item As TableView)
            ' Throws ArgumentException if a view with the same key value is already present.
            Me.m_items.Add(item.KeyValue, item)
        End Sub

        ''' <summary>
        ''' Pokusi se ziskat polozku podle klice. Pokud se podari, vraci true a polozku.
        ''' </summary>
        ''' <param name="key">Klic.</param>
        ''' <returns>true/false.</returns>
        Public Function TryGetItem(ByVal key As Identification.TableKey, ByRef item As TableView) As Boolean
            Return Me.m_items.TryGetValue(key.Value, item)
        End Function

        ''' <summary>
        ''' Odebere ze seznamu.
        ''' </summary>
        ''' <param name="item">Polozka.</param>
        ''' <returns>Vraci true pokud odebrani probehlo uspesne</returns>
        Public Function Remove(ByVal item As TableView) As Boolean
            ' Removes whatever view is stored under this key, even if it is a different instance
            ' from the one passed in.
            Return Me.m_items.Remove(item.KeyValue)
        End Function

        ''' <summary>
        ''' Vymaze celou kolekci.
        ''' </summary>
        Public Sub Clear()
            Me.m_items.Clear()
        End Sub

        ''' <summary>
        ''' Vrati klon tohoto objektu.
        ''' </summary>
        ''' <returns>Objekt <see cref="TableViewCollection"/></returns>
        Public Function Clone() As TableViewCollection
            ' This is a shallow clone. The new collection shares the same TableView instances as
            ' the original.
            Dim _clone As New TableViewCollection
            For Each item In Me
                _clone.Add(item)
            Next
            Return _clone
        End Function

        ''' <summary>
        ''' Obnoví data.
        ''' </summary>
        ''' <param name="item">Polozka do ktere je kolekci prirazena.</param>
        Public Sub Refresh(item As ModelView)
            Dim _tableView As TableView = Nothing
            ' ToList takes a snapshot first. Without it, the Remove and the assignment below would
            ' change the dictionary during enumeration and throw InvalidOperationException.
            For Each _pair In Me.m_items.ToList()
                If _pair.Value.IsDisposed Then
                    ' A disposed view is swapped for the current in-scope table with the same key,
                    ' or dropped when that key is no longer in scope. Views that are not disposed
                    ' are left unchanged. CType throws if InScopeTables is not a
                    ' ModelViewInscopeTableCollection.
                    If Not item.InScopeTables.TryGetTable(_pair.Key, _tableView) Then
                        Me.m_items.Remove(_pair.Key)
                    Else
                        Me.m_items(_pair.Key) = _tableView
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Test rovnosti
        ''' </summary>
        ''' <param name="obj">Objekt.</param>
        ''' <returns>True/false</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' TypeOf Nothing is False, so comparing with Nothing returns False.
            If TypeOf (obj) Is TableViewCollection Then
                Return Me.Equals(CType(obj, TableViewCollection))
            Else
                Return False
            End If
        End Function

        Public Overloads Function Equals(other As TableViewCollection) As Boolean Implements IEquatable(Of TableViewCollection).Equals
            If other Is Nothing Then Return False
            ' Every key here must exist in other, and the counts must match. Together this means
            ' both collections hold the same key set, regardless of instances or order.
            For Each item In Me
                If Not other.Contains(item) Then Return False
            Next
            Return other.Count = Me.Count
        End Function

        ''' <summary>
        ''' Vrati enumerator.
        ''' </summary>
        ''' <returns>Objekt <see cref="IEnumerator(Of TableView)"/></returns>
        Public Function GetEnumerator() As IEnumerator(Of TableView) Implements IEnumerable(Of TableView).GetEnumerator
            ' The order is the dictionary's value order, which is not a guaranteed ordering.
            Return Me.m_items.Values.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

#Region "Member variables"

        Private ReadOnly m_items As Dictionary(Of Integer, TableView)

#End Region

    End Class

End Namespace
