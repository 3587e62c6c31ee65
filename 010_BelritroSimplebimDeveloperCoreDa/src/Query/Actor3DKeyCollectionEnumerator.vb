' Presents a set of integer actor keys as a sequence of Actor3DKey values by wrapping the set's
' own enumerator. MoveNext and Reset pass straight through to the wrapped enumerator, while
' Current builds a key from the current integer.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    ''' <summary>
    ''' Enumerates the Actor3DKeyCollection
    ''' </summary>
    Public Class Actor3DKeyCollectionEnumerator
        Implements IEnumerator(Of Actor3DKey)
        ''' <summary>
        ''' Holds the set's enumerator until Dispose sets it to Nothing; after that, MoveNext, Reset
        ''' and Current all raise NullReferenceException.
        ''' </summary>
        Private _Enumerator As IEnumerator(Of System.Int32)
        Friend Sub New(ByVal dict As HashSet(Of Integer))
            MyBase.New()
            Me._Enumerator = dict.GetEnumerator
        End Sub

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return Me._Enumerator.MoveNext()
        End Function


        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Me._Enumerator.Reset()
        End Sub


        Public ReadOnly Property Current As Actor3DKey Implements System.Collections.Generic.IEnumerator(Of Actor3DKey).Current
            Get
                ' A new Actor3DKey is built on every read, so two reads at the same position give
                ' two separate instances with the same integer.
                Return New Actor3DKey(Me._Enumerator.Current)
            End Get
        End Property


        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private _Disposed As Boolean = False

        ''' <summary>
        ''' The _Disposed flag makes repeated calls harmless; with disposing False nothing is
        ''' released, but the flag is still set.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not Me._Disposed Then

                ' If disposing equals true, dispose all managed
                ' and unmanaged resources.
                If disposing Then
                    ' Dispose managed resources.
                    Me._Enumerator = Nothing
                End If

            End If
            ' Note disposing has been done.
            Me._Disposed = True

        End Sub

        ''' <summary>
        ''' The non-generic Current returns the same newly built key as the typed property.
        ''' </summary>
        Private ReadOnly Property IEnumerator_Current As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

    End Class


End Namespace
