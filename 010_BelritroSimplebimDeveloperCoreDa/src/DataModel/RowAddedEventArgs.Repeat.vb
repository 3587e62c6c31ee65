' Event data carrying the added Row; only this assembly can construct it, and handlers can only
' read it.
Namespace DataModel

    Public Class RowAddedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal item As Row)
            Me.m_Row = item
        End Sub

        Private m_Row As Row
        Public ReadOnly Property Row() As Row
            Get
                Return Me.m_Row
            End Get
        End Property
    End Class

End Namespace
