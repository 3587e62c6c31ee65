' Event data for a change in row views' include status. It holds the affected rows, the new status
' and the affected tables, all fixed by the Friend constructor, so only this assembly can create
' it.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Public Class RowViewIncludeStatusChangedEventArgs
    Inherits EventArgs

    Private _rows As RowViewCollection
    Private _affectedTables As TableViewCollection
    Private _isIncluded As Boolean

    Friend Sub New(rows As RowViewCollection, affectedTables As TableViewCollection, isIncluded As Boolean)
        _rows = rows
        _affectedTables = affectedTables
        _isIncluded = isIncluded
    End Sub

    Public ReadOnly Property RowViews As RowViewCollection
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property IsIncluded As Boolean
        Get
            Return _isIncluded
        End Get
    End Property

    Public ReadOnly Property AffectedTables As List(Of TableView)
        Get
            ' Copies the stored tables into a new list on each call, so a caller editing the
            ' result leaves the event's own collection unchanged.
            Return New List(Of TableView)(_affectedTables)
        End Get
    End Property


End Class
