Namespace TableWrapper
Public Class TableWrapperRowsAddedEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' Contains the rows object added to this table
    ''' </summary>
    Private _rows As List(Of Row)


    ''' <summary>
    ''' Gets the rows that were added
    ''' </summary>
    Public ReadOnly Property Rows As List(Of Row)
        Get
            Return _rows
        End Get

    End Property

    ''' <summary>
    ''' Stores the caller's list itself, not a copy, so later changes to that list show through
    ''' Rows.
    ''' </summary>
    Friend Sub New(rows As List(Of Row))
        Me._rows = rows
    End Sub

End Class

Public Class TableWrapperRowsRemovedEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' Contains the rows object removed from this table
    ''' </summary>
    Private _rows As List(Of Row)


    ''' <summary>
    ''' Gets the rows that were removed
    ''' </summary>
    Public ReadOnly Property Rows As List(Of Row)
        Get
            Return _rows
        End Get

    End Property

    ''' <summary>
    ''' Keeps the passed list by reference, as for added rows; the caller's later edits stay
    ''' visible.
    ''' </summary>
    Friend Sub New(rows As List(Of Row))

        Me._rows = rows
    End Sub

End Class


End Namespace
