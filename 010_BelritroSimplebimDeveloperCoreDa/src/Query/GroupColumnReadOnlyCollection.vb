' Presents a GroupColumnCollection as a read-only view of RowGroupColumn items addressed by
' IdentityKey. Each keyed member turns the key into its integer Value and passes it to the wrapped
' keyed collection, whose keys are each column's Identity.KeyValue.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public Class GroupColumnReadOnlyCollection
    Implements IEnumerable(Of RowGroupColumn)

#Region " Fields "

    Private ReadOnly _seed As GroupColumnCollection

#End Region

#Region " Constructor "

    Public Sub New(seed As GroupColumnCollection)

        Me._seed = seed

    End Sub

#End Region

#Region " Public Properties "

    Default Public ReadOnly Property Item(key As IdentityKey) As RowGroupColumn
        Get

            ' The KeyedCollection indexer throws KeyNotFoundException when no column has this key
            ' value, so call Contains first when absence is possible.
            Return Me._seed(key.Value)

        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get

            Return Me._seed.Count

        End Get
    End Property

    Public ReadOnly Property First As RowGroupColumn
        Get

            ' KeyedCollection has no First of its own, so the seed uses the LINQ First, which
            ' throws on an empty sequence; this Count check returns Nothing instead.
            If Me._seed.Count = 0 Then

                Return Nothing

            Else

                Return Me._seed.First

            End If

        End Get
    End Property

    Public Function Contains(key As IdentityKey) As Boolean
        Return Me._seed.Contains(key.Value)
    End Function

#End Region

#Region " IEnumerable Implementation "

    Public Function GetEnumerator() As IEnumerator(Of RowGroupColumn) Implements IEnumerable(Of RowGroupColumn).GetEnumerator

        Return Me._seed.GetEnumerator

    End Function

#End Region

#Region " IEnumerable (Non-Generic) Implementation "

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

        Return Me.GetEnumerator

    End Function

#End Region

End Class
End Namespace
