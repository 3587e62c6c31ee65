' Turns a list of reference values into the rows they point to. Each reference is resolved through
' TryGetRow against the Model, and any that fail are skipped. Only resolved rows are yielded.
' Current is written by that call through its backing field. Dispose clears references and holds
' nothing else.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.ReferenceData

Namespace DataModel.CellValues
Public Class ReferenceValueRowEnumerator
    Implements IEnumerator(Of Row)

    Private Property Enumerator As IEnumerator(Of ReferenceValue)

    ''' <summary>
    ''' MoveNext fills this through its backing field _Current, passed by reference to TryGetRow.
    ''' </summary>
    Public ReadOnly Property Current As Row Implements IEnumerator(Of Row).Current

    Private Property Model As Model

    Private Property Disposed As Boolean

    Friend Sub New(ByVal list As ReferenceValueList, ByVal model As Model)
        ' The source enumerator is taken once here, so Reset rewinds this same one rather than the
        ' list.
        Me.Enumerator = list.GetEnumerator
        Me.Model = model
    End Sub

    Private ReadOnly Property ICurrent As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the source is exhausted. For example, with references [bad, good],
    ''' the first pass skips bad and stops on good's row.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Do
            If Not Me.Enumerator.MoveNext Then Return False
            ' Loops past each unresolvable reference in a row, so a long run of them keeps the
            ' stack flat.
            If Me.Enumerator.Current.TryGetRow(Me.Model, Me._Current) Then Return True
        Loop
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        ' Current is left unchanged until the next successful MoveNext.
        Me.Enumerator.Reset()
    End Sub

#Region "IDisposable Support"

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Disposed Then
            If disposing Then
                Me._Current = Nothing
                Me.Enumerator = Nothing
                Me.Model = Nothing
            End If
            Me.Disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
