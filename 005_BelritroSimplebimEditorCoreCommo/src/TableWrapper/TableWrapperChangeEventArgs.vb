Namespace TableWrapper
''' <summary>
''' Provides data for <see cref="TableWrapper.TableWrapperChanged">TableWrapperChanged</see> events
''' </summary>
Public Class TableWrapperChangeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The changes belongs to the table of which wrapper is changed
    ''' </summary>
    Private _tableWrapperChanges As List(Of EventArgs)


    ''' <summary>
    ''' Gets the changes related to the table
    ''' </summary>
    Public ReadOnly Property TableWrapperChanges As List(Of EventArgs)

        Get
            ' Returns the internal list itself, so changes added later through AddChangeEvent show
            ' up for callers already holding it.
            Return Me._tableWrapperChanges
        End Get

    End Property
    ''' <summary>
    ''' Appends in call order and keeps duplicates.
    ''' </summary>
    Friend Sub AddChangeEvent(item As EventArgs)
        Me._tableWrapperChanges.Add(item)
    End Sub
End Class
End Namespace
