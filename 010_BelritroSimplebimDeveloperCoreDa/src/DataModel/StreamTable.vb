' Serves as a base for tables whose cell data is read through a BinaryReader over a stream. It
' keeps two mirrored dictionaries between integer column keys and dense column indexes, filled in
' order by AddColumnMapping. It also stores a type name per cell key, which StoreCellTypeName
' writes and RestoreCellTypeName puts back onto cells. Column cell enumeration is handed to
' StreamColumnCellEnumerator, and TrvHBdv7UX drops the reader and all maps before calling the
' base.
Imports System.Collections.Generic
Imports System.IO

Namespace DataModel

    Public MustInherit Class StreamTable
        Inherits Table

#Region " PROPERTIES "

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Emptiness is judged only by the stream's length, so a table with columns but a
                ' zero-length stream counts as empty.
                Return _dataReader.BaseStream.Length = 0L
            End Get
        End Property

#Region " PROTECTED "

        '== CELL STREAMING ===============================================
        Protected ReadOnly Property ColumnKeyToIndexMap As Dictionary(Of Integer, Integer)
            Get
                Return _columnKeyToIndexMap
            End Get
        End Property

#End Region ' PROTECTED

#Region " INTERNAL(Streaming) "

        Friend ReadOnly Property DataReader() As BinaryReader
            Get
                Return _dataReader
            End Get
        End Property

        Friend ReadOnly Property MappedColumnCount() As Integer
            Get
                ' Counts only the columns registered through AddColumnMapping.
                Return _columnIndexToKeyMap.Count
            End Get
        End Property

        Friend ReadOnly Property HasCellTypeName(ByVal key As Identification.CellKey) As Boolean
            Get
                Return _cellGuidsTypeNames.ContainsKey(key)
            End Get
        End Property

#End Region ' INTERNAL(Streaming)

#End Region ' PROPERTIES

#Region " METHODS "

#Region " INTERNAL(Table) "

        Friend Overrides Function GetColumnCellEnumerator(ByVal column As ColumnBase) As IEnumerator(Of Cell)
            Return New StreamColumnCellEnumerator(column)
        End Function

#End Region ' INTERNAL(Table)

#Region " INTERNAL "

        Friend Overrides Sub TrvHBdv7UX()
            _dataReader = Nothing
            _columnKeyToIndexMap = Nothing
            _columnIndexToKeyMap = Nothing
            _cellGuidsTypeNames = Nothing
            MyBase.TrvHBdv7UX()
        End Sub

#End Region ' INTERNAL

#Region " INTERNAL(Streaming) "

        Friend Sub AddColumnMapping(ByVal columnKey As Integer)
            ' The next index is the current map size, so indexes run 0, 1, 2 in the order keys
            ' arrive; adding key 17 and then key 5 maps 17 to 0 and 5 to 1. A repeated key makes
            ' Dictionary.Add throw before the reverse map is touched, so both maps stay in step.
            Dim columnIndex As Integer = ColumnKeyToIndexMap.Count
            ColumnKeyToIndexMap.Add(columnKey, columnIndex)
            _columnIndexToKeyMap.Add(columnIndex, columnKey)
        End Sub

        Friend Function GetColumnIndex(ByVal columnKey As Integer) As Integer
            Dim columnIndex As Integer
            If Not _columnKeyToIndexMap.TryGetValue(columnKey, columnIndex) Then
                ' -1 marks a column key that has no mapping.
                Return -1
            End If
            Return columnIndex
        End Function

        Friend Function GetColumnKey(ByVal columnIndex As Integer) As Integer
            Dim columnKey As Integer
            ' The TryGetValue result is ignored, so an index with no mapping returns 0.
            _columnIndexToKeyMap.TryGetValue(columnIndex, columnKey)
            Return columnKey
        End Function

        Friend Sub StoreCellTypeName(ByVal cell As Cell)
            ' An existing entry is overwritten, so the latest type name stored for a cell key
            ' wins.
            If _cellGuidsTypeNames.ContainsKey(cell.Key) Then
                _cellGuidsTypeNames(cell.Key) = cell.TypeName
                Return
            End If
            _cellGuidsTypeNames.Add(cell.Key, cell.TypeName)
            Return
        End Sub

        Friend Sub RestoreCellTypeName(ByVal cell As Cell)
            Dim typeName As String = Nothing
            ' A cell with no stored entry keeps its current type name.
            If _cellGuidsTypeNames.TryGetValue(cell.Key, typeName) Then
                cell.SetTypeName(typeName)
            End If
        End Sub

#End Region ' INTERNAL(Streaming)

#End Region ' METHODS

#Region " FIELDS "

#Region " PRIVATE "

        Private _dataReader As BinaryReader

        '== MAPPING ======================================================
        Private _columnKeyToIndexMap As Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Reverse of the key-to-index map, filled alongside it by AddColumnMapping so both hold
        ''' the same pairs.
        ''' </summary>
        Private _columnIndexToKeyMap As Dictionary(Of Integer, Integer)

        '== CELL STREAMING ===============================================
        Private _cellGuidsTypeNames As Dictionary(Of Identification.CellKey, String)

#End Region ' PRIVATE

#End Region ' FIELDS

    End Class

End Namespace
