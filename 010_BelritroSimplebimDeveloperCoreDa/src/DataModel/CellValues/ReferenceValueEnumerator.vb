' Enumerates a ReferenceValueList as ReferenceValue objects by wrapping the list's enumerator of
' packed Long row keys. MoveNext advances that inner enumerator. Each read of Current builds a new
' ReferenceValue from the current packed id, so two reads return separate objects with the same
' table and row ids.
Namespace DataModel.CellValues
    Public Class ReferenceValueEnumerator
        Implements IEnumerator(Of ReferenceValue)

        ''' <summary>
        ''' This is the list that Reset goes back to. _current starts equal to it and is only ever
        ''' reassigned to it.
        ''' </summary>
        Private _parent As ReferenceValueList
        Private _current As ReferenceValueList
        Private _enumerator As IEnumerator(Of Long)

        Friend Sub New(parent As ReferenceValueList)
            _parent = parent
            _current = parent
            _enumerator = _current.GetRowKeyEnumerator()
        End Sub

        Public ReadOnly Property Current As ReferenceValue Implements IEnumerator(Of ReferenceValue).Current
            Get
                Return New ReferenceValue(_enumerator.Current)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        ''' <summary>
        ''' The enumerator keeps no position of its own, because the position lives entirely in the
        ''' inner key enumerator.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return _enumerator.MoveNext
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Asks the list for a new key enumerator instead of resetting the old one, so the walk
            ' starts over from the list's keys.
            _current = _parent
            _enumerator = _current.GetRowKeyEnumerator()
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only managed references are dropped here. A call with disposing False changes
            ' nothing but the flag.
            If Not Me.disposedValue Then
                If disposing Then
                    _parent = Nothing
                    _current = Nothing
                    Me._enumerator = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

End Namespace
