' Narrows an enumeration of in-scope row view groups down to those whose key value appears in a
' set of filtered-in keys. The enumerator wraps the in-scope collection's own enumerator and skips
' non-matching groups inside MoveNext. Current simply reports the wrapped enumerator's position.
' The key set is held by reference, so changes made to it during enumeration affect which later
' groups are returned.
Namespace DataModelView

    Public Class FilteredInGroupEnumerator
        Implements IEnumerator(Of RowViewGroup)

        Private mInScopeGroups As ModelViewInScopeGroupCollection
        Private mFilteredInGroups As HashSet(Of Integer)
        Private mEnumerator As IEnumerator(Of RowViewGroup)

        Friend Sub New(ByVal inScopeGroups As ModelViewInScopeGroupCollection, ByVal filteredInGroups As HashSet(Of Integer))
            Me.mInScopeGroups = inScopeGroups
            Me.mFilteredInGroups = filteredInGroups
            Me.mEnumerator = mInScopeGroups.GetEnumerator
        End Sub

        Public ReadOnly Property Current() As RowViewGroup Implements System.Collections.Generic.IEnumerator(Of RowViewGroup).Current
            Get
                Return Me.mEnumerator.Current
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Advances the inner enumerator until it lands on a group whose key is in the set. For
            ' example, with groups keyed 1, 2 and 3 and a set of {2}, the first call skips 1 and
            ' stops on 2, and the next call skips 3 and returns False.
            Do While Me.mEnumerator.MoveNext
                If Me.mFilteredInGroups.Contains(Me.mEnumerator.Current.KeyValue) = True Then
                    Return True
                End If
            Loop
            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Reset asks the collection for a fresh enumerator, which places the position before
            ' the first group again.
            Me.mEnumerator = mInScopeGroups.GetEnumerator
        End Sub

#Region "IDisposable Support"

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.mIsDisposed Then
                If disposing Then
                    Me.mInScopeGroups = Nothing
                    Me.mFilteredInGroups = Nothing
                    Me.mEnumerator = Nothing
                End If
            End If
            Me.mIsDisposed = True
        End Sub

        Private mIsDisposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

End Namespace
