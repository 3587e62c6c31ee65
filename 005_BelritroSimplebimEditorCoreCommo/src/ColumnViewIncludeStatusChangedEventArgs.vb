Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

''' <summary>
''' Provides data for the ColumnViewIncludeStatusChanged event.
''' </summary>
Public Class ColumnViewIncludeStatusChangedEventArgs
    Inherits EventArgs

    Private _columnViews As ColumnViewCollection

    Private _tableViews As List(Of TableView)

    Private _isIncluded As Boolean

    ''' <summary>
    ''' Only code in the same assembly can create this object. The collections are kept as
    ''' given, not copied, so every handler sees the same instances the raiser passed.
    ''' </summary>
    Friend Sub New(columnViews As ColumnViewCollection, tableViews As List(Of TableView), isIncluded As Boolean)
        Me._columnViews = columnViews
        Me._tableViews = tableViews
        Me._isIncluded = isIncluded
    End Sub

    ''' <summary>
    ''' The single 'Is Included' status shared by all ColumnViews carried by this event.
    ''' </summary>
    Public ReadOnly Property IsIncluded As Boolean
        Get
            Return Me._isIncluded
        End Get
    End Property

    ''' <summary>
    ''' Gets the ColumnViews for which the 'Is Included' status is changed. All ColumnViews are with the same 'Is Included' status.
    ''' </summary>
    Public ReadOnly Property ColumnViews As ColumnViewCollection
        Get
            Return Me._columnViews
        End Get
    End Property

    ''' <summary>
    ''' TableViews for the corresponding ColumnViews that can be affected when the 'Is Include' status is changed.
    ''' </summary>
    Public ReadOnly Property AffectedTables As List(Of TableView)
        Get
            Return Me._tableViews
        End Get
    End Property

End Class
