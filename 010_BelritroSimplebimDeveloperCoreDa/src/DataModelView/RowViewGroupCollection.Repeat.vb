' Holds RowViewGroup items in a keyed collection, filing each group under its own GroupKey. Every
' constructor fills the collection one Add call at a time. Clone puts the same items into a new
' collection, so adding or removing items in one collection leaves the other unchanged. AsReadOnly
' hands out a read-only wrapper. ModelGroups collects each group's ModelGroup into a separate
' model-side collection.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    Public NotInheritable Class RowViewGroupCollection
        Inherits chainedKeyedCollection(Of GroupKey, RowViewGroup)

        ' __Protected__

        Protected Overrides Function getKeyForItem(item As RowViewGroup) As GroupKey
            ' The key comes from the group itself, so a lookup by GroupKey returns the group whose
            ' Key matches.
            Return item.Key
        End Function

        ' __Constructors__

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal item As RowViewGroup)

            MyBase.New
            Add(item)

        End Sub

        Public Sub New(ByVal items As IEnumerable(Of RowViewGroup))

            MyBase.New
            For Each item As RowViewGroup In items
                Add(item)
            Next

        End Sub

        ' __Methods__

        Public Function Clone() As RowViewGroupCollection

            Dim clone_ As New RowViewGroupCollection

            For Each item As RowViewGroup In Me
                clone_.Add(item)
            Next

            Return clone_

        End Function

        Public Function AsReadOnly() As RowViewGroupReadOnlyCollection

            Return New RowViewGroupReadOnlyCollection(Me)

        End Function

        Public ReadOnly Property ModelGroups As DataModel.RowGroupReadOnlyCollection
            Get
                ' The collection is rebuilt on every read, so it reflects the groups present at
                ' that moment, in this collection's enumeration order.
                Dim groups As New DataModel.RowGroupCollection

                For Each item As RowViewGroup In Me
                    groups.Add(item.ModelGroup)
                Next
                Return groups.AsReadOnly
            End Get
        End Property

    End Class
End Namespace
