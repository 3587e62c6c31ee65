Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    ''' <summary>
    ''' Bietet Daten für das Ereignis von <see cref="Cube"/> wenn sich ein Zellenwert ändert.
    ''' </summary>
    Public Class CellValueChangeEventArgs
        Inherits EventArgs

#Region "Fields"

        ''' <summary>
        ''' Keys are kept as raw integers. The public key properties build new key objects from them
        ''' on each call.
        ''' </summary>
        Private _tableKeyValue As Integer
        Private _rowKeyValue As Integer
        Private _columnKeyValue As Integer
        Private _columnType As ColumnType
        Private _oldStatus As CellStatus
        Private _oldValue As CellValueBase
        Private _newStatus As CellStatus
        Private _newValue As CellValueBase

#End Region 'Fields

#Region "Constructor"

        ''' <summary>
        ''' Initialisiert eine neue Instanz der Klasse "CellValueChangeEventArgs" mit der alten und der neuen Zelle.
        ''' </summary>
        ''' <param name="oldCell">Die alte Zelle.</param>
        ''' <param name="newCell">Die neue Zelle.</param>
        Friend Sub New(oldCell As Cell, newCell As Cell)
            MyBase.New()

            ' oldCell is dereferenced in both branches, so it must not be Nothing. Without a new
            ' cell, NewValue stays Nothing and the table, row and column keys and the column type
            ' are taken from the old cell.
            If newCell IsNot Nothing Then
                _tableKeyValue = newCell.Row.Table.TableKeyValue
                _rowKeyValue = newCell.Row.KeyValue
                _columnKeyValue = newCell.Column.ColumnKeyValue
                _newStatus = newCell.Status
                _newValue = newCell.Value
                _columnType = newCell.Column.ColumnType
            Else
                _tableKeyValue = oldCell.Row.Table.TableKeyValue
                _rowKeyValue = oldCell.Row.KeyValue
                _columnKeyValue = oldCell.Column.ColumnKeyValue
                _newStatus = CellStatus.Unavailable
                _columnType = oldCell.Column.ColumnType
            End If

            ' The old status and value always come from the old cell, whichever branch ran.
            _oldStatus = oldCell.Status
            _oldValue = oldCell.Value

        End Sub 'New

        ''' <summary>
        ''' Initialisiert eine neue Instanz der Klasse "CellValueChangeEventArgs" mit den angegebenen Schlüsseln.
        ''' </summary>
        ''' <param name="tableKeyValue">Der Tabellenschlüssel.</param>
        ''' <param name="rowKeyValue">Der Zeilenschlüssel.</param>
        ''' <param name="columnKeyValue">Der Spaltenschlüssel.</param>
        Friend Sub New(tableKeyValue As Integer, rowKeyValue As Integer, columnKeyValue As Integer, columnType As ColumnType)
            ' Used when only the keys are known. It always reports an available cell becoming
            ' unavailable, with OldValue and NewValue left as Nothing.
            MyBase.New()
            _tableKeyValue = tableKeyValue
            _rowKeyValue = rowKeyValue
            _columnKeyValue = columnKeyValue
            _columnType = columnType
            _oldStatus = CellStatus.Available
            _newStatus = CellStatus.Unavailable

        End Sub 'New

#End Region 'Constructor

#Region "Properties"

        ''' <summary>
        ''' Ruft den Wert des Tabellenschlüssels ab.
        ''' </summary>
        Friend ReadOnly Property TableKeyValue As Integer
            Get
                Return _tableKeyValue
            End Get
        End Property 'TableKeyValue

        ''' <summary>
        ''' Ruft den Wert des Zeilenschlüssels ab.
        ''' </summary>
        Friend ReadOnly Property RowKeyValue As Integer
            Get
                Return _rowKeyValue
            End Get
        End Property 'RowKeyValue

        ''' <summary>
        ''' Ruft den Wert des Spaltenschlüssels ab.
        ''' </summary>
        Friend ReadOnly Property ColumnKeyValue As Integer
            Get
                Return _columnKeyValue
            End Get
        End Property 'ColumnKeyValue

        ''' <summary>
        ''' Ruft den Spaltentyp der Zelle ab.
        ''' </summary>
        ''' <value>
        ''' Der Spaltentyp der Zelle.
        ''' </value>
        Public ReadOnly Property ColumnType As ColumnType
            Get
                Return _columnType
            End Get
        End Property 'ColumnType

        ''' <summary>
        ''' Ruft den Schlüssel der Tabelle ab.
        ''' </summary>
        ''' <value>
        ''' Der Schlüssel der Tabelle.
        ''' </value>
        Public ReadOnly Property TableKey As TableKey
            Get
                ' A new TableKey is created on every call. After the first constructor runs
                ' without a new cell, it wraps the old cell's table key.
                Return New TableKey(_tableKeyValue)
            End Get
        End Property 'TableKey

        ''' <summary>
        ''' Ruft den Zeilenschlüssel ab.
        ''' </summary>
        ''' <value>
        ''' Der Zeilenschlüssel.
        ''' </value>
        Public ReadOnly Property RowKey As RowKey
            Get
                Return New RowKey(_rowKeyValue)
            End Get
        End Property 'RowKey

        ''' <summary>
        ''' Ruft den Spaltenschlüssel ab.
        ''' </summary>
        ''' <value>
        ''' Der Spaltenschlüssel.
        ''' </value>
        Public ReadOnly Property ColumnKey As ColumnKey
            Get
                Return New ColumnKey(_columnKeyValue)
            End Get
        End Property 'ColumnKey

        ''' <summary>
        ''' Ruft den Zellenschlüssel ab.
        ''' </summary>
        ''' <value>
        ''' Der Zellenschlüssel.
        ''' </value>
        Public ReadOnly Property CellKey As CellKey
            Get
                ' The column key is passed before the row key. For column 7 and row 3 this is
                ' CellKey(7, 3).
                Return New CellKey(_columnKeyValue, _rowKeyValue)
            End Get
        End Property 'CellKey

        ''' <summary>
        ''' Ruft den Zeilenverweis ab.
        ''' </summary>
        ''' <value>
        ''' Der Zeilenverweis.
        ''' </value>
        Public ReadOnly Property RowReference As ReferenceValue
            Get
                ' Built from the table and row keys only. The column plays no part, so every cell
                ' of one row yields the same arguments here.
                Return New ReferenceValue(_tableKeyValue, _rowKeyValue)
            End Get
        End Property 'RowReference

        ''' <summary>
        ''' Gibt den alten Status der Zelle an.
        ''' </summary>
        ''' <value>
        ''' Der Status der Zelle.
        ''' </value>
        Public ReadOnly Property OldStatus As CellStatus
            Get
                Return _oldStatus
            End Get
        End Property 'OldStatus

        ''' <summary>
        ''' Ruft den alten Wert der Zelle ab.
        ''' </summary>
        ''' <value>
        ''' Der Wert der Zelle.
        ''' </value>
        Public ReadOnly Property OldValue As CellValueBase
            Get
                Return _oldValue
            End Get
        End Property 'OldValue

        ''' <summary>
        ''' Gibt den neuen Status der Zelle an.
        ''' </summary>
        ''' <value>
        ''' Der Status der Zelle.
        ''' </value>
        Public ReadOnly Property NewStatus As CellStatus
            Get
                Return _newStatus
            End Get
        End Property 'NewStatus

        ''' <summary>
        ''' Ruft den neuen Wert der Zelle ab.
        ''' </summary>
        ''' <value>
        ''' Der Wert der Zelle.
        ''' </value>
        Public ReadOnly Property NewValue As CellValueBase
            Get
                Return _newValue
            End Get
        End Property 'NewValue

#End Region 'Properties

    End Class 'CellValueChangeEventArgs
End Namespace
