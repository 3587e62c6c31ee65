' Event data for a removed column view, carrying the table and column keys and a filter flag
' rather than the ColumnView object itself.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class ColumnViewRemovedEventArgs
    Inherits EventArgs

    Friend Sub New(tableKey As TableKey, columnKey As ColumnKey, wasFilteredIn As Boolean)

      _tableKey = tableKey
      _columnKey = columnKey
      _wasFilteredIn = wasFilteredIn

    End Sub

    Private _tableKey As TableKey
    Private _columnKey As ColumnKey
    Private _wasFilteredIn As Boolean
    Public ReadOnly Property TableKey As TableKey
      Get
        Return _tableKey
      End Get
    End Property
    Public ReadOnly Property ColumnKey As ColumnKey
      Get
        Return _columnKey
      End Get
    End Property

    ''' <summary>
    ''' The filter status passed in by the raising code, kept unchanged for handlers.
    ''' </summary>
    Public ReadOnly Property WasFilteredIn As Boolean
      Get
        Return _wasFilteredIn
      End Get
    End Property

  End Class
End Namespace
