' Keeps a hash set of integer object keys so that adding a key already in the set sends a debug
' report instead of storing it again. Keys leave the set only through Remove, and HasCurrentObject
' is true while at least one key remains.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Global.IntegerSets
    Friend Class WrittenObjectSet

        ' a set of written object keys, used to report objects written more than once
        Private _rows As ChainedHashSet(Of Int32)

#Region " Methods "

        Friend Sub New()
            _rows = New ChainedHashSet(Of Int32)()
        End Sub

        Friend Sub Add(e As Int32)
            ' The set's indexer is the same membership test Contains uses; a repeated key is only
            ' reported and not added, so each key is held at most once.
            If _rows(e) Then
                ReportDebug(String.Format(
                    Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Debug_WriteOnce_ObjectWrittenMoreThanOnce, e))
            Else
                _rows.Add(e)
            End If
        End Sub

        ''' <summary>
        ''' Removing a key lets a later Add of it pass without a report.
        ''' </summary>
        Friend Sub Remove(e As Int32)
            _rows.Remove(e)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the number of keys currently held in the <see cref="WrittenObjectSet"/>.
        ''' </summary>
        Friend ReadOnly Property Count As Int32
            Get
                Return _rows.Count
            End Get
        End Property

        Friend ReadOnly Property Rows As ChainedHashSet(Of Int32)
            Get
                Return _rows
            End Get
        End Property

        Friend ReadOnly Property Contains(e As Int32) As Boolean
            Get
                Return _rows(e)
            End Get
        End Property

        ''' <summary>
        ''' True while any key has been added and not yet removed.
        ''' </summary>
        Friend ReadOnly Property HasCurrentObject() As Boolean
            Get
                Return _rows.Count > 0
            End Get
        End Property

#End Region

    End Class
End Namespace
