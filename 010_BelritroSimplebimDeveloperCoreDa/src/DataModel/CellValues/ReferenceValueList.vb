' Enumerates a ReferenceValueList in two layers. ReferenceValueEnumerator walks the list's Long
' reference ids and wraps each id in a ReferenceValue. ReferenceValueListRows pairs a list with a
' Model. Its ReferenceValueRowEnumerator resolves each ReferenceValue to a Row in that model and
' skips ids that do not resolve. Enumerators share the list's _refs collection rather than copying
' it.
Namespace DataModel.CellValues

    Public Class ReferenceValueEnumerator
        Implements IEnumerator(Of ReferenceValue)

        ''' <summary>
        ''' Keeps the list passed to the constructor so that Reset can restore _parent from it.
        ''' </summary>
        Private _enumerator As ReferenceValueList
        Private _parent As ReferenceValueList
        Private _refs As IEnumerator(Of Long)
        Private _disposed As Boolean

        Friend Sub New(parent As ReferenceValueList)
            _enumerator = parent
            _parent = parent
            ' Reads the parent's Friend _refs collection directly, so enumeration follows the
            ' list's stored ids in that collection's order.
            _refs = _parent._refs.GetEnumerator
        End Sub

        Public ReadOnly Property Current As ReferenceValue Implements IEnumerator(Of ReferenceValue).Current
            Get
                ' Each read creates a new ReferenceValue, so two reads at the same position give
                ' separate objects wrapping the same id.
                Return New ReferenceValue(_refs.Current)
            End Get
        End Property

        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return _refs.MoveNext
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Restarts by taking a new enumerator from the parent's _refs instead of resetting the
            ' old one.
            _parent = _enumerator
            _refs = _parent._refs.GetEnumerator
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A second Dispose call returns here and does nothing.
            If Me._disposed Then Return
            If disposing Then
                ' Dispose of the resources, events, and delegates you added to this class here.
                _enumerator = Nothing
                _parent = Nothing
                _refs = Nothing
            End If
            ' Note that this is not thread safe.
            Me._disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Each GetEnumerator call builds an independent row enumerator over the same list and model,
    ''' so the rows can be walked more than once.
    ''' </summary>
    Public Class ReferenceValueListRows
        Implements IEnumerable(Of Row), IDisposable

        Private _list As ReferenceValueList
        Private _model As Model
        Private _disposed As Boolean

        Friend Sub New(list As ReferenceValueList, model As Model)
            _list = list
            _model = model
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return New ReferenceValueRowEnumerator(_list, _model)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Me._disposed Then Return
            If disposing Then
                ' Dispose of the resources, events, and delegates you added to this class here.
                _list = Nothing
                _model = Nothing
            End If
            ' Note that this is not thread safe.
            Me._disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    Public Class ReferenceValueRowEnumerator
        Implements IEnumerator(Of Row)

        Private _enumerator As IEnumerator(Of ReferenceValue)
        Private _row As Row
        Private _model As Model
        Private _disposed As Boolean

        Friend Sub New(list As ReferenceValueList, model As Model)
            ' Takes the list's ReferenceValue enumerator now, so the rows come from the list's
            ' references in the order it yields them.
            _enumerator = list.GetEnumerator
            _model = model
        End Sub

        Public ReadOnly Property Current As Row Implements IEnumerator(Of Row).Current
            Get
                ' Holds the row written by the last TryGetRow call. It is meaningful only after
                ' MoveNext has returned True.
                Return _row
            End Get
        End Property

        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Advances past references that TryGetRow cannot resolve in _model. If the ids are 5,
            ' 9 and 12 and only 9 resolves, the first call returns True with the row for 9, and
            ' the next call returns False.
            While _enumerator.MoveNext
                If _enumerator.Current.TryGetRow(_model, _row) Then
                    Return True
                End If
            End While
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Only the inner enumerator is reset, and _row keeps its last value until MoveNext
            ' runs again.
            _enumerator.Reset()
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Me._disposed Then Return
            If disposing Then
                ' Dispose of the resources, events, and delegates you added to this class here.
                _row = Nothing
                _enumerator = Nothing
                _model = Nothing
            End If
            ' Note that this is not thread safe.
            Me._disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
