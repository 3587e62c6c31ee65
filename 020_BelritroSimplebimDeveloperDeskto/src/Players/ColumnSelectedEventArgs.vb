' Pairs a TableKey with a ColumnKey as event data. The constructor stores both keys as passed,
' without checks, and read-only properties return them unchanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Players

  Public Class ColumnSelectedEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _tableKey As TableKey
    Private _columnKey As ColumnKey
#End Region

#Region "Properties"
    Public ReadOnly Property TableKey As TableKey
      Get
        Return Me._tableKey
      End Get
    End Property

    Public ReadOnly Property ColumnKey As ColumnKey
      Get
        Return Me._columnKey
      End Get
    End Property
#End Region

    Public Sub New(ByVal tableKey As TableKey, ByVal columnKey As ColumnKey)
      Me._tableKey = tableKey
      Me._columnKey = columnKey
    End Sub
  End Class

End Namespace
