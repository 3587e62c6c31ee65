' Event data carrying one added column, set by an assembly-internal constructor and then only
' readable by handlers.
Namespace DataModel

    Public Class ColumnAddedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal item As ColumnBase)
            Me.m_Column = item
        End Sub

        Private m_Column As ColumnBase
        Public ReadOnly Property Column() As ColumnBase
            Get
                Return Me.m_Column
            End Get
        End Property
    End Class

End Namespace
