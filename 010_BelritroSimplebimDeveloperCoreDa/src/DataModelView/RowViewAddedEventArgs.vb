' Event data raised when a row view is added. It carries the added row view, whether that row
' passes the current filter, and two flags saying whether a mother row was added in 3D and in 2D.
Namespace DataModelView
Public Class RowViewAddedEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal item As RowView, ByVal isFilteredIn As Boolean, ByVal motherRow3DAdded As Boolean, ByVal motherRow2DAdded As Boolean)
        Me.RowView = item
        Me.IsFilteredIn = isFilteredIn
        Me.MotherRow3DAdded = motherRow3DAdded
        Me.MotherRow2DAdded = motherRow2DAdded
    End Sub

    Public ReadOnly Property RowView As RowView

    ''' <summary>
    ''' Not stored: TableKey and RowKey are read through the held RowView each time, so they follow
    ''' that row view's Table and Key.
    ''' </summary>
    Public ReadOnly Property TableKey As Identification.TableKey
        Get
            Return RowView.Table.Key
        End Get
    End Property

    Public ReadOnly Property RowKey As Identification.RowKey
        Get
            Return RowView.Key
        End Get
    End Property

    Public ReadOnly Property IsFilteredIn As Boolean

    Public ReadOnly Property MotherRow3DAdded As Boolean

    Public ReadOnly Property MotherRow2DAdded As Boolean

End Class
End Namespace
