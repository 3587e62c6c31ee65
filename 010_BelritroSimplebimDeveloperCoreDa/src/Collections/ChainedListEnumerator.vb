Namespace Collections

    ''' <summary>
    ''' Walks the blocks in chain order and switches to the next block when one runs out.
    ''' </summary>
    Public Class ChainedListEnumerator(Of T)
        Implements IEnumerator(Of T)

#Region "Fields"

        ' The list we're iterating over
        Private myParent As ChainedList(Of T)
        ''' <summary>
        ''' The block currently being enumerated. It only moves forward until Reset.
        ''' </summary>
        Private myCurrentChainedList As ChainedList(Of T)
        ' The smart pointer
        Private myIEnumerator As IEnumerator(Of T)
        ' Disposal flags
        Private myDisposed As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new enumerator. Only accessible to parent classes.
        ''' </summary>
        ''' <param name="parent">The parent list whose members we're enumerating.
        ''' </param>
        Friend Sub New(parent As ChainedList(Of T))

            ' Store state
            myParent = parent

            ' Start at the beginning
            Reset()

        End Sub

#End Region

#Region "IEnumerator(Of T) Implementation"

        ''' <summary>
        ''' Gets the object at the enumerator's current position.
        ''' </summary>
        Public ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
            Get
                ' Return object at our current position
                Return myIEnumerator.Current
            End Get
        End Property
        ''' <summary>
        ''' Gets the current element in the collection.
        ''' </summary>
        Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        ''' <summary>
        ''' Advances the enumerator to the next element of the collection.
        ''' </summary>
        ''' <returns>True if the enumerator was successfully 
        ''' advanced to the next element; False if the enumerator has passed
        ''' the end of the collection.</returns>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext

            ' Try our enumerator first
            If myIEnumerator.MoveNext() Then
                ' Moved OK
                Return True
            Else
                ' We're at the end of the list
                ' Is there another list?
                If myCurrentChainedList.HasOverflow Then
                    ' Switch to the next list
                    myCurrentChainedList = myCurrentChainedList.GetOverflow
                    ' A changed block is detected by the List enumerator only while that block is
                    ' being enumerated. Changes to other blocks are not seen.
                    myIEnumerator = myCurrentChainedList.GetPrimaryEnumerator()
                    ' And re-recurse
                    Return MoveNext()

                Else
                    ' We're really done
                    Return False
                End If
            End If

        End Function
        ''' <summary>
        ''' Sets the pointer to the first element in this enumeration.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset

            ' Go back to this collection
            myCurrentChainedList = myParent
            ' Get the smart pointer to the list
            myIEnumerator = myCurrentChainedList.GetPrimaryEnumerator()

        End Sub

#End Region

#Region "IDisposable Implementation"

        ''' <summary>
        ''' The fields are cleared only on the first call. After Dispose, Current and MoveNext must
        ''' not be used.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not myDisposed Then
                If disposing Then
                    ' Don't maintain a reference to the parent collection
                    myParent = Nothing
                    myCurrentChainedList = Nothing
                    ' Don't maintain a reference to the collection enumerator
                    myIEnumerator = Nothing
                End If
            End If
            ' Set disposal flag
            myDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes the enumerator.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Run the dispose method
            Dispose(True)
            ' Suppress finalization for better performance
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
