' Presents a ColumnCollection as a read-only view keyed by ColumnKey. Lookup, count, first
' element, membership test and enumeration are each passed straight to the wrapped collection, and
' the class offers no way to add or remove columns.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public Class ColumnReadOnlyCollection
    Implements IEnumerable(Of ColumnBase)

#Region " Fields "

    Private _seed As ColumnCollection

#End Region

#Region " Constructor "

    Public Sub New(seed As ColumnCollection)

        Me._seed = seed

    End Sub

#End Region

#Region " Public Properties "

    Default Public ReadOnly Property Item(key As ColumnKey) As ColumnBase
        Get

            Return Me._seed.Item(key)

        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get

            Return Me._seed.Count

        End Get
    End Property

    Public ReadOnly Property First As ColumnBase
        Get

            ' Checking Count first makes an empty collection yield Nothing instead of asking the
            ' wrapped collection for a first element it lacks.
            If Me._seed.Count = 0 Then

                Return Nothing

            Else

                Return Me._seed.First

            End If

        End Get
    End Property

    Public Function Contains(key As ColumnKey) As Boolean
        Return Me._seed.Contains(key)
    End Function

#End Region

#Region " IEnumerable Implementation "

    Public Function GetEnumerator() As IEnumerator(Of ColumnBase) Implements IEnumerable(Of ColumnBase).GetEnumerator

        Return Me._seed.GetEnumerator

    End Function

#End Region

#Region " IEnumerable (Non-Generic) Implementation "

    ''' <summary>
    ''' Non-generic enumeration reuses the generic enumerator, so both kinds of loop walk the same
    ''' sequence.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

        Return Me.GetEnumerator

    End Function

#End Region

End Class
End Namespace
