''' <summary>
''' Provides data for <see cref="ModelViewLayoutController.ModelViewChanged">ModelViewLayoutController.ModelViewChanged</see> event
''' </summary>
Public Class ModelViewChangeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The changes of to the modelView which triggers the ModelViewChanged event
    ''' </summary>
    Private _modelViewChanges As List(Of EventArgs)


    ''' <summary>
    ''' Copies the seed into a new list, so later changes to the caller's sequence do not affect
    ''' these arguments. A null seed throws.
    ''' </summary>
    Friend Sub New(seed As IEnumerable(Of EventArgs))
        Me._modelViewChanges = New List(Of EventArgs)(seed)
    End Sub

    Friend Sub AddModelViewChangeEvent(item As EventArgs)
        Me._modelViewChanges.Add(item)
    End Sub

    Public ReadOnly Property ModelViewChangeEvents As ObjectModel.ReadOnlyCollection(Of EventArgs)
        Get
            ' This is a read-only wrapper over the live list, so events added later are visible
            ' through collections returned earlier.
            Return Me._modelViewChanges.AsReadOnly()
        End Get
    End Property
End Class
