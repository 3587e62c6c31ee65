' Collects a batch of model change event arguments, seeded at construction and added to by friend
' code, and gives handlers a read-only view of them.
Imports System.Collections.ObjectModel

''' <summary>
''' Arguments for the ModelChange event.
''' </summary>
Public Class ModelChangeEventArgs

    Inherits EventArgs

    Private _modelChanges As List(Of EventArgs)

    Friend Sub New(seed As IEnumerable(Of EventArgs))
        _modelChanges = New List(Of EventArgs)(seed)
    End Sub

    Friend Sub AddModelChangeEvent(item As EventArgs)
        _modelChanges.Add(item)
    End Sub

    Public ReadOnly Property ModelChangeEvents As ReadOnlyCollection(Of EventArgs)
        Get
            ' The wrapper reads the live list, so items added later still show through it.
            Return _modelChanges.AsReadOnly()
        End Get
    End Property

End Class
