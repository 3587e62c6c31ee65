' Read-only wrapper over a list of column views whose First returns Nothing instead of failing
' when the list is empty.
Namespace DataModelView
  Public Class ColumnViewReadOnlyCollection
    Inherits ObjectModel.ReadOnlyCollection(Of ColumnView)

    Public Sub New(list As IList(Of ColumnView))
      MyBase.New(list)
    End Sub

    Public ReadOnly Property First As ColumnView
      Get
        If Me.Count = 0 Then
          Return Nothing
        Else
          Return Me(0)
        End If
      End Get
    End Property
  End Class
End Namespace
