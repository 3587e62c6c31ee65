' Holds TableView items keyed by the TableKey that each item's Key() returns. The constructors
' fill it from a single view, a sequence of views, or the owning tables of a sequence of rows.
' Clone and equality both walk the items. Equality ignores order and only compares membership and
' count.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    Public NotInheritable Class TableViewCollection
        Inherits ChainedKeyedCollection(Of TableKey, TableView)
        Implements IEquatable(Of TableViewCollection)

        Protected Overrides Function GetKeyForItem(item As TableView) As TableKey
            Return item.Key()
        End Function

        Public Sub New()

        End Sub

        Public Sub New(ByVal item As TableView)
            MyBase.New()
            MyBase.Add(item)
        End Sub

        Public Sub New(ByVal items As IEnumerable(Of TableView))
            MyBase.New()
            For Each tbv In items
                MyBase.Add(tbv)
            Next
        End Sub

        ''' <summary>
        ''' Each row contributes its Table once, so many rows from one table give a single entry.
        ''' </summary>
        Public Sub New(ByVal rows As IEnumerable(Of RowView))
            MyBase.New()
            For Each rv In rows
                If Not Me.Contains(rv.Table) Then
                    Me.Add(rv.Table)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The copy holds the same TableView instances in a new collection, so changing a view is
        ''' seen through both.
        ''' </summary>
        Public Function Clone() As TableViewCollection
            Dim tvc = New TableViewCollection()
            For Each tv In Me
                tvc.Add(tv)
            Next
            Return tvc
        End Function

        ''' <summary>
        ''' Any object that is not a TableViewCollection, Nothing included, is unequal; otherwise
        ''' the typed overload decides.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not TypeOf obj Is TableViewCollection Then
                Return False
            End If
            Return Equals(CType(obj, TableViewCollection))
        End Function

        Public Overloads Function Equals(ByVal other As TableViewCollection) As Boolean _
            Implements IEquatable(Of TableViewCollection).Equals
            If other Is Nothing Then
                Return False
            End If
            ' Equal counts plus every item of Me being in other make order irrelevant: {A,B}
            ' equals {B,A}, while {A} never equals {A,B}.
            If other.Count() <> Me.Count() Then
                Return False
            End If
            For Each tbv In Me
                If Not other.Contains(tbv) Then
                    Return False
                End If
            Next
            Return True
        End Function

    End Class
End Namespace
