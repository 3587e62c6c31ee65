Imports System.IO

Namespace DataModel

    ''' <summary>
    ''' Represents a write-only <see cref="Table"/> implementation that writes row data to a
    ''' <see cref="System.IO.Stream"/> through a <see cref="BinaryWriter"/>.
    ''' </summary>
    <DebuggerDisplay("Name = {Name}")> _
    Public NotInheritable Class WriteOnceTable
        Inherits StreamTable

#Region " Fields "

        Private _writer As BinaryWriter
        Private _rows As WriteOnceTableRowCollection

#End Region

#Region " Properties "

#Region " Public "

        Public Overrides ReadOnly Property TableType() As TableType
            Get
                Return TableType.WriteOnce
            End Get
        End Property

        ''' <summary>
        ''' Gets the rows of this <see cref="Table"/>.
        ''' </summary>
        Public Overrides ReadOnly Property Rows() As TableRowCollection
            Get
                ' After Dispose, _rows is Nothing, so this check comes before handing it out.
                Me.CheckDisposed()
                Return _rows
            End Get
        End Property

#End Region

#Region " Internal "

        Friend Function GetWriter() As BinaryWriter
            Return _writer
        End Function

        ''' <summary>
        ''' Here a lookup adds a new row for the key through TryAddRow instead of finding an
        ''' existing one. When it returns False, item is left as passed in.
        ''' </summary>
        Friend Overrides Function TryGetRow(rowKeyValue As Integer, ByRef item As Row) As Boolean

            Dim row As WriteOnceRow

            If _rows.TryAddRow(rowKeyValue, row) Then
                item = row
                Return True
            End If

            Return False
        End Function

#End Region

#End Region

#Region " Methods "

#Region " Public "

        ''' <summary>
        ''' Gets the <see cref="Row"/> in this <see cref="Table"/> that matches the specified
        ''' <see cref="RowKey"/>. The method returns <c>False</c> if no <see cref="Row"/> with
        ''' the specified <see cref="RowKey"/> can be found.
        ''' </summary>
        ''' <param name="key">The <see cref="RowKey"/> of the <see cref="Row"/> to be retrieved.</param>
        ''' <param name="item">The reference to be used to store the retrieved <see cref="Row"/>.</param>
        Public Overrides Function TryGetRow(key As Identification.RowKey, ByRef item As Row) As Boolean
            ' This forwards to the integer overload, so a lookup by RowKey also adds the row.
            Return TryGetRow(key.Value, item)
        End Function

        ''' <summary>
        ''' Attempts to set the initial <see cref="Row"/> capacity of this <see cref="Table"/> to the specified value.
        ''' </summary>
        ''' <param name="capacity">The initial <see cref="Row"/> capacity.</param>
        Public Function SetInitialRowCapacity(capacity As Int32) As Boolean
            ' The result of InitializeStorage is passed through unchanged.
            Return _rows.InitializeStorage(capacity)
        End Function

        ''' <summary>
        ''' Any call made once IsDisposed is set returns without touching the stream.
        ''' </summary>
        Public Sub Dispose()

            ' nothing to do if already disposed
            If Me.IsDisposed Then Return

            ' finalize the stream and release the writer
            _writer.BaseStream.Dispose()
            ' The base stream is disposed before the writer reference is dropped, while _writer
            ' can still reach it.
            _writer = Nothing

            ' release the rows
            _rows = Nothing

            ' finally dispose the table
            MyBase.Dispose()
        End Sub

#End Region

#Region " Friend "

        '''<summary>
        ''' Releases the references held by a copy of this <see cref="WriteOnceTable"/>.
        ''' </summary>
        Friend Overrides Sub DisposeCopy()

            ' set the writer to Nothing when disposing a copy
            _writer = Nothing

            ' set the rows reference to Nothing
            _rows = Nothing

            ' dispose the copy
            MyBase.DisposeCopy()
        End Sub

#End Region

#End Region

    End Class

End Namespace
