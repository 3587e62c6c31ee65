Imports System.Collections.ObjectModel
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    ''' <summary>
    ''' kolekce View objektů
    ''' </summary>
    Public Class ColumnViewCollection
        Inherits KeyedCollection(Of Integer, ColumnView)

        'pouze potomci
#Region "Protected"
        ''' <summary>
        ''' Vrátí primární integer klíč pro Item
        ''' </summary>
        ''' <param name="item">Item skeletonu</param>
        Protected Overrides Function GetKeyForItem(item As ColumnView) As Integer
            'musí existovat kvůli indexaci pro rychlý přístup k elementům
            Return item.KeyValue
        End Function
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Vytvoří instanci kolekce
        ''' </summary>
        Public Sub New()
            ' The default base constructor creates the key lookup on the first Add, so lookups by
            ' key never scan the list.
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Vytvoří instanci kolekce s prvním prvkem.
        ''' </summary>
        ''' <param name="item">Item listu</param>
        Public Sub New(item As ColumnView)
            MyBase.New()
            Add(item)
        End Sub

        ''' <summary>
        ''' Adding an item whose KeyValue is already present throws ArgumentException.
        ''' </summary>
        Public Sub New(items As IEnumerable(Of ColumnView))
            For Each item As ColumnView In items
                Me.Add(item)
            Next
        End Sub
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Nahradí prvek v kolekci s cílem stejného keyValue
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns>True = prvek nahrazen<br/>False - prvek není v kolekci</returns>
        Public Function Replace(item As ColumnView) As Boolean
            If Contains(item.KeyValue) Then
                ' SetItem keeps the item's position and updates the key lookup to point at the new
                ' item.
                SetItem(Items.IndexOf(Dictionary(item.KeyValue)), item)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Merge kolekce
        ''' </summary>
        ''' <param name="other">Kolekce přidávaných prvků</param>
        Public Sub Merge(other As ColumnViewCollection)
            For Each item As ColumnView In other
                ' On a shared key the existing item is kept and the one from other is skipped.
                If Not Contains(item.KeyValue) Then
                    Me.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' sloupce v other jsou subtrahovány z currentní kolekce
        ''' </summary>
        ''' <param name="other"></param>
        Public Sub Subtract(other As ColumnViewCollection)
            For Each item As ColumnView In other
                If Contains(item.KeyValue) Then
                    Remove(item.KeyValue)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Intersekce, my current kolekce je očistěna 
        ''' </summary>
        ''' <param name="other"></param>
        Public Sub Intersect(other As ColumnViewCollection)
            ' Holds the items to remove, not the result. Removing them while enumerating Me would
            ' invalidate the enumerator.
            Dim target As New ColumnViewCollection
            For Each item As ColumnView In Me
                ' Items that stay keep the instances from this collection, not the ones from
                ' other.
                If Not other.Contains(item.KeyValue) Then
                    target.Add(item)
                End If
            Next

            For Each item As ColumnView In target
                Me.Remove(item.KeyValue)
            Next
        End Sub

        ''' <summary>
        ''' Vytvoří novou kolekci stejných prvků
        ''' </summary>
        ''' <returns>Nová kolekce</returns>
        Public Function Clone() As ColumnViewCollection
            ' Only the collection is new. Items are added as they are, in the same order.
            Dim target As New ColumnViewCollection
            For Each item As ColumnView In Me
                target.Add(item)
            Next
            Return target
        End Function

#End Region

    End Class

End Namespace
