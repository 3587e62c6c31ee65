' Builds a per-table statistics grid for a palette module that shows the active model of a
' SingleModelPlayer. The host must call SetPlayer before Load, because Load runs Calculate, which
' reads the model through that player. Calculate adds one data-source row per table with its name,
' type and row count. It adds counts of typed columns and filled cells from the two helpers and a
' fill ratio, plus reference and byte figures where the table supports them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players

Public Class paletteStatistics
  Implements IPaletteModule

#Region "Declarations"

  Public ReadOnly Property Guid As System.Guid Implements IPaletteModule.Guid
    Get
      ' A fixed value identifies the module type, while InstanceGuid differs per instance.
      Return New System.Guid("{349B3176-73DF-4771-9AE5-361EDA02FC80}")
    End Get
  End Property

  Public Shadows ReadOnly Property Enabled As Boolean Implements IPaletteModule.Enabled
    Get
      Return True
    End Get
  End Property

  Public Shadows ReadOnly Property Name As String Implements IPaletteModule.Name
    Get
      Return "Statistics"
    End Get
  End Property

  Public ReadOnly Property Description As String Implements IPaletteModule.Description
    Get
      Return "Statistics..."
    End Get
  End Property

  Public ReadOnly Property Image As Bitmap Implements IPaletteModule.Image
    Get
      Return Nothing
    End Get
  End Property

  Private WithEvents _modelPlayer As SingleModelPlayer

  Private _instanceGuid As System.Guid

  Public ReadOnly Property InstanceGuid As System.Guid Implements IPaletteModule.InstanceGuid
    Get
      ' Created on first read and then kept, so each instance reports one stable value.
      If _instanceGuid = System.Guid.Empty Then
        _instanceGuid = System.Guid.NewGuid()
      End If
      Return _instanceGuid
    End Get
  End Property

  Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
    Get
      Return Me
    End Get
  End Property

  Public Sub SetPlayer(modelPlayer As SingleModelPlayer) Implements IPaletteModule.SetPlayer
    _modelPlayer = modelPlayer
  End Sub

#End Region

#Region "Methods"

  Public Shadows Sub Load() Implements IPaletteModule.Load
    Calculate()
  End Sub

  Public Sub Unload() Implements IPaletteModule.Unload

  End Sub

#End Region

#Region "Functions"

  Private Sub Calculate()

    ' Clearing first keeps repeated Load calls from stacking duplicate rows.
    udsActiveModel.Rows.Clear()
    For Each t As Table In _modelPlayer.ActiveModel.Tables

      Dim row As Infragistics.Win.UltraWinDataSource.UltraDataRow = udsActiveModel.Rows.Add()
      row.Tag = t

      Dim filledCellCount = CountFilledCells(t)
      Dim typedColumnCount = CountTypedColumns(t)

      row("name") = t.Name
      row("type") = t.TableType.ToString()
      row("rowcount") = t.Rows.Count
      row("columncount") = typedColumnCount
      row("nullcolumncount") = filledCellCount
      If filledCellCount > 0 Then
        ' A positive filled count implies at least one row and one typed column, so the divisor is
        ' never zero; e.g. 30 filled cells over 10 rows × 4 typed columns gives 0.75. With no
        ' filled cells the ratio cell stays unset.
        row("nullrowpercent") = CDbl(filledCellCount) / CDbl(t.Rows.Count * typedColumnCount)
      End If
      ' Tables that do not allow references, or are not MemoryStreamTable below, leave those cells
      ' empty.
      If t.AllowReferencedBy Then
        row("referencedbycount") = t.ReferencedByCount
      End If
      If TypeOf (t) Is MemoryStreamTable Then
        Dim mst = DirectCast(t, MemoryStreamTable)
        row("bytecount") = mst.ByteCount
        row("rowbytecount") = mst.RowByteCount
        row("cellbytecount") = mst.CellByteCount
      End If

    Next

    ' Resizing runs after all rows are added so widths fit every row of the first band.
    For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In ugActiveModel.DisplayLayout.Bands(0).Columns
      c.PerformAutoResize(Infragistics.Win.UltraWinGrid.PerformAutoSizeType.AllRowsInBand, True)
    Next

  End Sub

  Private Function CountTypedColumns(ByVal source As Table) As Integer
    Dim count As Integer = 0
    For Each c1 In source.Columns
      ' Unknown-typed columns are skipped here and in CountFilledCells, so the ratio's numerator
      ' and denominator cover the same columns.
      If Not c1.ColumnType = ColumnType.Unknown Then
        count = count + 1
      End If
    Next
    Return count
  End Function

  Private Function CountFilledCells(ByVal source As Table) As Integer
    Dim hascontent As Integer = 0
    For Each r1 In source.Rows
      For Each c1 In source.Columns
        If c1.ColumnType = ColumnType.Unknown Then Continue For
        If Not r1.Cells(c1.Key).HasValue Then Continue For
        hascontent = hascontent + 1
      Next
    Next
    Return hascontent
  End Function
#End Region

End Class
