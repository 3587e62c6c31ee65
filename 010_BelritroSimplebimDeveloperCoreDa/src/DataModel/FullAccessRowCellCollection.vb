' Keeps one row's cells in storage that changes shape as the row grows. Nothing is allocated while
' the row is empty, a list searched linearly holds the first ten cells, and a dictionary keyed by
' column key value holds the cells after that. AddCellToStorage drives these changes of shape.
' InternalItem, Count, removal, enumeration, Clear and TrimStorage each branch on the same mode
' field to pick the live structure. Keyed reads that find no stored cell do not fail; they build a
' fresh Cell from column information instead.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Namespace DataModel
Public NotInheritable Class FullAccessRowCellCollection
  Inherits RowCellCollection

  Private Enum EListStorageMode
    Empty
    Horizontal 'Linear search
    Vertical 'Index search
  End Enum

  Private m_CellList As List(Of Cell)
  Private m_CellDictionary As Dictionary(Of Integer, Cell)
  ''' <summary>
  ''' Decides which field holds the cells. In Empty mode neither structure is used, and after a
  ''' switch to Vertical the list is set to Nothing.
  ''' </summary>
  Private m_StorageMode As EListStorageMode = EListStorageMode.Empty


  Public Overrides ReadOnly Property Count As Integer
    Get
      Dim result As Integer

      ' Reads storage without CheckDisposed, and returns 0 once Clear or DisposeAll has reset the
      ' mode.
      Select Case m_StorageMode
        Case EListStorageMode.Empty
          result = 0
        Case EListStorageMode.Horizontal
          result = m_CellList.Count
        Case EListStorageMode.Vertical
          result = m_CellDictionary.Count
      End Select

      Return result
    End Get
  End Property

  Default Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
    Get
      CheckDisposed()

      ' True for a stored cell, and also for a referenced-by column even when no cell is stored
      ' for it.
      If Me.InternalItem(key.Value) IsNot Nothing Then
        Return True
      ElseIf GetReferencedByColumn(key.Value) IsNot Nothing Then
        Return True
      End If

      Return False
    End Get
  End Property

  Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
    Get
      CheckDisposed()

      Dim existingCell As Cell = Me.InternalItem(columnKeyValue)
      If existingCell IsNot Nothing Then
        Return existingCell
      End If

      ' Fallback order matters: a referenced-by column gets a cell built from the parent's
      ' reference values, and only then is the table's column lookup tried.
      Dim column As ColumnBase = GetReferencedByColumn(columnKeyValue)
      If column IsNot Nothing Then
        Dim referenceValues = CType(Me.Parent(DirectCast(column, ReferencedByColumn)), ReferenceValueList)
        Return New Cell(referenceValues, Me.Parent, column)
      End If

      column = CType(Me.Parent.Table.Columns.XH34fLyPlk(columnKeyValue), ColumnBase)
      If column IsNot Nothing Then
        ' The column exists but this row stores no cell for it, so the returned cell is marked
        ' Unavailable.
        Return New Cell(CellStatus.Unavailable, Me.Parent, column)
      End If

      ' An unknown key still yields a cell that carries only the parent, so callers never receive
      ' Nothing.
      Return New Cell(Me.Parent)
    End Get
  End Property

  Public Overrides ReadOnly Property Item(ByVal key As ColumnKey) As Cell
    Get
      Return Me.Item(key.Value)
    End Get
  End Property


#Region "Add or remove operations"


  Protected Overrides Function TryAddCellToInternalStorage(ByVal newItem As Cell, ByVal oldItem As Cell) As Boolean
    Return AddCellToStorage(newItem, oldItem)
  End Function

  Protected Friend Overrides Function TryRemoveCellFromInternalStorage(ByVal key As ColumnKey, ByRef removedCell As Cell) As Boolean
    ' Removal by key first finds the stored cell, so the item overload below removes the exact
    ' instance that is reported back.
    Dim cellToRemove = Me.InternalItem(key.Value)
    If cellToRemove IsNot Nothing Then
      removedCell = cellToRemove
      Me.TryRemoveCellFromInternalStorage(cellToRemove)
      Return True
    Else
      removedCell = Nothing
#If DEBUG Then
    System.Diagnostics.Debug.WriteLine("RowCellCollection.Remove: remove was called on a non-existant cell.")
#End If
      Return False
    End If
  End Function

  Friend Overrides Function TryRemoveCellFromInternalStorage(ByVal item As Cell) As Boolean
    Dim s = m_StorageMode
    Select Case s
      Case EListStorageMode.Horizontal
        ' List.Remove matches by equality and reports whether a match was found.
        Return m_CellList.Remove(item)
      Case EListStorageMode.Empty
#If DEBUG Then
        System.Diagnostics.Debug.WriteLine("RowCellCollection.Remove: remove was called on a non-existant cell.")
#End If
        Return False
      Case EListStorageMode.Vertical
        ' Dictionary mode removes by the cell's own key value and does not compare the instance.
        Return m_CellDictionary.Remove(item.Key.Value)
      Case Else
        Return False
    End Select
  End Function

  Public Overrides Sub Clear()
    CheckDisposed()

    'Clear the list which custodies all the cells inside.
    Dim oldCells = New List(Of Cell)

    Dim oldstate = m_StorageMode
    If oldstate = EListStorageMode.Horizontal Then
      For Each storedCell In m_CellList
        oldCells.Add(storedCell)
      Next
    ElseIf oldstate = EListStorageMode.Vertical Then
      For Each kvp In m_CellDictionary
        oldCells.Add(kvp.Value)
      Next
    End If

    ' Cells are copied out before disposal, so disposing them cannot change a collection that is
    ' being enumerated.
    For Each oldCell In oldCells
      If oldCell.IsDisposed = False Then
        oldCell.Dispose()
      End If
    Next

    m_CellList = Nothing
    m_CellDictionary = Nothing
    m_StorageMode = EListStorageMode.Empty
  End Sub

  Friend Overrides Sub DisposeAll()
    ' Storage references are dropped after the base disposal, and the mode returns to Empty so
    ' later reads treat the row as empty.
    MyBase.DisposeAll()

    m_CellDictionary = Nothing
    m_CellList = Nothing
    m_StorageMode = EListStorageMode.Empty
  End Sub

  Private ReadOnly Property InternalItem(columnKeyValue As Integer) As Cell
    Get
      ' Only stored cells are looked up here; any mode other than Horizontal or Vertical returns
      ' Nothing.
      If m_StorageMode = EListStorageMode.Horizontal Then

        For i = 0 To m_CellList.Count - 1
          Dim currentCell As Cell = m_CellList(i)

          If currentCell.Key.Value = columnKeyValue Then
            Return currentCell
          End If
        Next

        Return Nothing
      ElseIf m_StorageMode = EListStorageMode.Vertical Then
        Dim tempCell As Cell = Nothing
        If m_CellDictionary.TryGetValue(columnKeyValue, tempCell) Then Return tempCell

        Return Nothing
      Else
        Return Nothing
      End If
    End Get
  End Property

#End Region

  Friend Function AddCellToStorage(
  ByVal newItem As Cell,
  ByVal oldItem As Cell) As Boolean

    ' When replacing a cell that was not Unavailable, the new cell goes straight into the current
    ' structure with no size check or mode change. In Empty mode nothing is stored, yet True is
    ' returned.
    If oldItem IsNot Nothing AndAlso oldItem.Status <> CellStatus.Unavailable Then
      Select Case m_StorageMode
        Case EListStorageMode.Horizontal
          m_CellList.Add(newItem)
        Case EListStorageMode.Vertical
          m_CellDictionary.Add(newItem.Key.Value, newItem)
      End Select

      Return True
    End If

    Dim currentMode = Me.m_StorageMode
    Select Case currentMode
      Case EListStorageMode.Empty
        m_CellList = New List(Of Cell)
        m_StorageMode = EListStorageMode.Horizontal
        m_CellList.Add(newItem)
      Case EListStorageMode.Horizontal
        ' Example: with ten cells in the list, the eleventh add builds a dictionary with capacity
        ' 11, copies the ten cells, drops the list and adds the new cell.
        If m_CellList.Count = 10 Then
          m_CellDictionary = New Dictionary(Of Integer, Cell)(m_CellList.Count + 1)

          m_StorageMode = EListStorageMode.Vertical
          Dim lastIndex As Integer = m_CellList.Count - 1

          For i = 0 To lastIndex
            Dim existingCell As Cell

            existingCell = m_CellList(i)
            m_CellDictionary.Add(existingCell.Key.Value, existingCell)
          Next

          m_CellList = Nothing
          ' Dictionary.Add throws ArgumentException if a cell with the same key value is already
          ' stored.
          m_CellDictionary.Add(newItem.Key.Value, newItem)
        Else
          m_CellList.Add(newItem)
        End If
      Case EListStorageMode.Vertical
        m_CellDictionary.Add(newItem.Key.Value, newItem)
      Case Else
        Return False
    End Select

    Return True
  End Function


#Region "Enumerator"
  Friend Sub TrimStorage()
    'Trim the internal storage to its current size.

    If m_StorageMode = EListStorageMode.Vertical Then
      ' The dictionary is rebuilt with capacity equal to its count, so space left over from growth
      ' and removals is released.
      Dim tempCollectDict = New Dictionary(Of Integer, Cell)(m_CellDictionary.Count)

      For Each kvp In m_CellDictionary
        tempCollectDict.Add(kvp.Key, kvp.Value)
      Next
      m_CellDictionary = tempCollectDict

    ElseIf m_StorageMode = EListStorageMode.Horizontal Then
      If m_CellList.Capacity <> m_CellList.Count Then
        m_CellList.TrimExcess()
      End If
    End If

    ' After storage is trimmed, list-valued cells with content are deflated as well.
    For Each cel As Cell In Me
      If cel.HasNonEmptyValue Then
        If TypeOf cel.Value Is CellValueList Then
          DirectCast(cel.Value, CellValueList).Deflate()
        End If
      End If
    Next
  End Sub

  Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
    Return Me.GetEnumerator()
  End Function

  Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
    Dim sourceList As IEnumerable(Of Cell)

    'Return correct set of cells according to the state
    Select Case Me.m_StorageMode
      Case EListStorageMode.Horizontal
        sourceList = Me.m_CellList
      Case EListStorageMode.Vertical
        sourceList = Me.m_CellDictionary.Values
      Case Else
        sourceList = New List(Of Cell)
    End Select

    Return sourceList.GetEnumerator
  End Function
#End Region


End Class
End Namespace
