' Event data raised when a row view is removed. It stores the table and row keys directly instead
' of a RowView, along with whether the row was filtered in and whether mother rows were removed in
' 3D and 2D.
Namespace DataModelView
Public Class RowViewRemovedEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal tableKey As Identification.TableKey, ByVal rowKey As Identification.RowKey, ByVal wasFilteredIn As Boolean, ByVal motherRow3DRemoved As Boolean, ByVal motherRow2DRemoved As Boolean)
        Me.TableKey = tableKey
        Me.RowKey = rowKey
        Me.WasFilteredIn = wasFilteredIn
        Me.MotherRow3DRemoved = motherRow3DRemoved
        Me.MotherRow2DRemoved = motherRow2DRemoved
    End Sub

    Public ReadOnly Property TableKey As Identification.TableKey

    Public ReadOnly Property RowKey As Identification.RowKey

    Public ReadOnly Property WasFilteredIn As Boolean

    Public ReadOnly Property MotherRow3DRemoved As Boolean

    Public ReadOnly Property MotherRow2DRemoved As Boolean

End Class
End Namespace
