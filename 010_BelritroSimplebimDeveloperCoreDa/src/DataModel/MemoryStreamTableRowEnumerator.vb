Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Public Class MemoryStreamTableRowEnumerator
    Implements IEnumerator(Of Row)
#Region " Declarations"
#Region " Constants"
    ''' <summary>
    ''' Tabla asociada al origen de datos.
    ''' </summary>
    Private m_table As MemoryStreamTable

    ''' <summary>
    ''' Número de filas que tienen los datos
    ''' </summary>
    Private m_rowCount As Integer

    ''' <summary>
    ''' Indice de la operación Movenext actual.
    ''' </summary>
    Private m_currentRowIndex As Integer

    ''' <summary>
    ''' Longitud de una fila de datos.
    ''' </summary>
    Private m_rowLength As Integer

    ''' <summary>
    ''' Acceso rápido a la fila actual.
    ''' </summary>
    Private m_currentRow As MemoryStreamRow

    ''' <summary>
    ''' Lector de datos desde el parent de la tabla asociada a los datos.
    ''' </summary>
    Private m_dataBuffer As ContiguousMemoryStream

    ''' <summary>
    ''' Indica si se ha eliminado la tabla o no.
    ''' </summary>
    Private m_disposedValue As Boolean


#End Region
#End Region

#Region " Constructors"
    ''' <summary>
    ''' Inicializa una nueva instancia de la clase mas adecuada.
    ''' </summary>
    Friend Sub New(ByVal parent As MemoryStreamTable)
        m_table = parent
        ' Starting at -1 makes the first MoveNext land on row 0; until then Current returns
        ' Nothing.
        m_currentRowIndex = -1
        ' The row count and row length are captured here and in Reset only, so rows added later
        ' stay unseen until Reset.
        m_rowCount = m_table.RowCount
        m_rowLength = m_table.RowSize
        ' DirectCast throws InvalidCastException if the buffer is not a ContiguousMemoryStream.
        m_dataBuffer = m_table.GetDataBuffer
    End Sub
#End Region

#Region " Properties"

    Public ReadOnly Property Current() As Row Implements System.Collections.Generic.IEnumerator(Of Row).Current
        Get
            Return m_currentRow

        End Get

    End Property

    Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

#End Region

#Region " Methods"

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' With zero rows the first call already returns False; after the last row every further
        ' call returns False.
        If m_rowCount <= m_currentRowIndex + 1 Then
            Return False
        End If

        'Move to next row
        m_currentRowIndex += 1

        Dim RowID As Integer
        ' Rows are fixed-length, e.g. row index 3 with a length of 40 starts at byte 120.
        Dim RowOffset As Integer = m_currentRowIndex * m_rowLength

        ' The seek is absolute, so position changes made through the shared buffer between calls
        ' do not shift this read.
        m_dataBuffer.Seek(RowOffset, System.IO.SeekOrigin.Begin)
        RowID = m_dataBuffer.ReadInt32
        m_currentRow = New MemoryStreamRow(m_table, RowID, RowOffset)

        Return True
    End Function


    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        m_currentRowIndex = -1
        m_rowCount = m_table.RowCount
        m_rowLength = m_table.RowSize
        m_currentRow = Nothing

    End Sub

#Region " IDisposable Support"

    ''' <summary>
    ''' Only references are dropped; the shared buffer is left open.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_disposedValue Then
            If disposing Then
                m_table = Nothing
                m_currentRow = Nothing
            End If
        End If

        m_disposedValue = True

    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
End Namespace
