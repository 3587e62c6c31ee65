' Bundles individual change event args into one event, kept in the order they were added and
' exposed read-only.
Namespace DataModel
    Public Class ModelChangeEventArgs
        Inherits EventArgs

        Friend Sub New()
            Me.m_Events = New List(Of EventArgs)
        End Sub

        ''' <summary>
        ''' Copies the entries of seed into a new list, so later Add calls on either instance stay
        ''' separate; seed must not be Nothing.
        ''' </summary>
        Friend Sub New(ByVal seed As ModelChangeEventArgs)
            Me.m_Events = New List(Of EventArgs)(seed.m_Events)
        End Sub

        Friend Sub Add(ByVal a As EventArgs)
            Me.m_Events.Add(a)
        End Sub

        Private m_Events As List(Of EventArgs)
        Public ReadOnly Property ModelChangeEvents() As System.Collections.ObjectModel.ReadOnlyCollection(Of EventArgs)
            Get
                ' The wrapper is a live view, so entries added after it was obtained still show
                ' through.
                Return Me.m_Events.AsReadOnly
            End Get
        End Property
    End Class
End Namespace
