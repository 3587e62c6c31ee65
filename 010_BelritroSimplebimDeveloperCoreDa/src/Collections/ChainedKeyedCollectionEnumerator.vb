Namespace Collections

    ''' <summary>
    ''' Enumerates only the values of a ChainedDictionary, in the order its own key/value enumerator
    ''' yields them.
    ''' </summary>
    Public Class ChainedKeyedCollectionEnumerator(Of TKey, TItem)
        Implements IEnumerator(Of TItem)

#Region "Fields"

        ' The collection we're iterating over
        Private myParent As ChainedDictionary(Of TKey, TItem)
        ' The smart pointer
        Private myIEnumerator As IEnumerator(Of KeyValuePair(Of TKey, TItem))
        ' Disposal flags
        Private myDisposed As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Reset runs here to fetch the first enumerator, so parent must not be Nothing.
        ''' </summary>
        Public Sub New(parent As ChainedDictionary(Of TKey, TItem))

            ' Store state
            myParent = parent

            ' Start at the beginning
            Reset()

        End Sub

#End Region

#Region "IEnumerator(Of TItem) Implementation"
        ''' <summary>
        ''' Current 
        ''' </summary>
        ''' <value>The current item</value>
        Public ReadOnly Property Current() As TItem Implements IEnumerator(Of TItem).Current
            Get
                ' The key is dropped; only the value half of the current pair is exposed.
                Return myIEnumerator.Current.Value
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
            ' Must be called once before Current is read, as with any IEnumerator.
            Return myIEnumerator.MoveNext()
        End Function
        ''' <summary>
        ''' Sets the pointer to the first element in this enumeration.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            ' Get the smart pointer to the list
            myIEnumerator = myParent.GetEnumerator()
        End Sub
#End Region

#Region "IDisposable Implementation"

        ''' <summary>
        ''' The flag is set even on later calls, so a second Dispose does nothing more. After
        ''' Dispose the fields are Nothing, so the enumerator must not be used again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not myDisposed Then
                If disposing Then
                    ' Don't maintain a reference to the parent collection
                    myParent = Nothing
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
