' Keeps a stream table's binary reader, a two-way map between column keys and sequential column
' indexes, and a buffer of cell type names keyed by cell key. Columns are registered one by one
' through SetColumnKeyToIndexMap, and GetColumnIndex and GetColumnKey then translate in either
' direction. Row cells can store their type name in the buffer and later read it back. DisposeCopy
' clears all of these references before the base cleanup runs.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.IO

Namespace DataModel
Partial Public MustInherit Class StreamTable
	Inherits Table

	Protected Sub New(ByVal identity As IdentityBase, ByVal parent As Model, ByVal keyValue As Integer, ByVal initialColumnCapacity As Integer)
		MyBase.New(identity, parent, keyValue, initialColumnCapacity)
	End Sub

	Protected Sub New(ByVal source As Table)
		MyBase.New(source)
	End Sub

	Private mStream As BinaryReader

	Friend ReadOnly Property Stream As BinaryReader
		Get
			Return mStream
		End Get
	End Property

	Public Overrides ReadOnly Property IsEmpty As Boolean
		Get
			' The table counts as empty only when the underlying stream has zero length.
			Return Me.Stream.BaseStream.Length = 0
		End Get
	End Property

	Private mColumnKeyToIndexMap As Dictionary(Of Integer, Integer)
	Protected ReadOnly Property ColumnKeyToIndexMap As Dictionary(Of Integer, Integer)
		Get
			Return mColumnKeyToIndexMap
		End Get
	End Property

	Private mColumnIndexToKeyMap As Dictionary(Of Integer, Integer)

	Friend ReadOnly Property ColumnCount As Integer
		Get
			Return mColumnIndexToKeyMap.Count
		End Get
	End Property

	''' <summary>
	''' The new index is the map's count before insertion, so keys get 0, 1, 2 in registration
	''' order; registering 40 and then 17 gives 40→0 and 17→1. Registering the same key twice
	''' throws, because Dictionary.Add rejects duplicates.
	''' </summary>
	Friend Sub SetColumnKeyToIndexMap(columnKey As Integer)
		Dim columnIndex As Integer
		columnIndex = Me.ColumnKeyToIndexMap.Count
		Me.ColumnKeyToIndexMap.Add(columnKey, columnIndex)
		mColumnIndexToKeyMap.Add(columnIndex, columnKey)
	End Sub

	Friend Function GetColumnIndex(columnKey As Integer) As Integer
		Dim columnIndex As Integer
		If Me.ColumnKeyToIndexMap.TryGetValue(columnKey, columnIndex) Then
			Return columnIndex
		End If
		' -1 marks a key that was never registered.
		Return -1
	End Function

	Friend Function GetColumnKey(columnIndex As Integer) As Integer
		Dim columnKey As Integer
		' For an unmapped index, TryGetValue leaves the Integer default, so the result is 0.
		mColumnIndexToKeyMap.TryGetValue(columnIndex, columnKey)
		Return columnKey
	End Function

	Private mCellReadBuffer As Dictionary(Of CellKey, String)

	Friend Function CellReadBufferContains(key As CellKey) As Boolean
		Return mCellReadBuffer.ContainsKey(key)
	End Function

	Friend Sub UpdateCellReadBuffer(cell As Cell)
		' Overwrite-or-add keeps only the latest type name for each cell key.
		If mCellReadBuffer.ContainsKey(cell.Key) Then
			mCellReadBuffer(cell.Key) = cell.TypeName
		Else
			mCellReadBuffer.Add(cell.Key, cell.TypeName)
		End If
	End Sub

	Friend Sub ReadCellFromBuffer(cell As Cell)
		Dim typeName As String
		typeName = Nothing
		' A cell with no buffered entry keeps its current type name.
		If mCellReadBuffer.TryGetValue(cell.Key, typeName) Then
			cell.SetTypeName(typeName)
		End If
	End Sub

	Friend Overrides Function GetColumnCellEnumerator(column As ColumnBase) As IEnumerator(Of Cell)
		Return New StreamColumnCellEnumerator(column)
	End Function

	Friend Overrides Sub DisposeCopy()
		mStream = Nothing
		mColumnKeyToIndexMap = Nothing
		mColumnIndexToKeyMap = Nothing
		mCellReadBuffer = Nothing
		MyBase.DisposeCopy()
	End Sub

End Class
End Namespace
