Namespace Collections

    ''' <summary>
    ''' Offers enumeration, Count and First only. Enumeration follows the source as it is now, while
    ''' Count and First keep the values passed in.
    ''' </summary>
    Public Class ChainedReadOnlyCollection(Of T)
        Implements IEnumerable(Of T)
        Implements IDisposable

#Region "Fields/Accessors"

        ' Parent collection, base enumerator and counts
        Private myBaseCollection As IEnumerable(Of T)
        ''' <summary>
        ''' Fixed at construction and not recomputed, so it can differ from the source after later
        ''' changes.
        ''' </summary>
        Private myCount As Integer
        Private myBaseFirst As T
        ' Disposal flag
        Private myDisposed As Boolean

#End Region

#Region "Constructor/Dispose"

        ''' <summary>
        ''' Count and first are taken as given and are not checked against source.
        ''' </summary>
        Public Sub New(source As IEnumerable(Of T), count As Integer, first As T)
            myBaseCollection = source
            myCount = count
            myBaseFirst = first
        End Sub

#Region "IDisposable Implementation"

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not myDisposed Then
                If disposing Then
                    ' Don't let this enumerator reference its parent
                    ' List any more - this will allow it to be GC-ed
                    myBaseCollection = Nothing
                    ' After Dispose, Count returns 0, First returns the default of T, and
                    ' GetEnumerator can no longer reach the source.
                    myCount = 0
                    myBaseFirst = Nothing
                End If
            End If
            ' Mark us as disposed
            myDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes the read only collection.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Call the dispose method
            Dispose(True)
            ' Suppress finalization for better performance
            GC.SuppressFinalize(Me)
        End Sub

#End Region
#End Region

#Region "Match IList(Of T) accessors"
        ''' <summary>
        ''' Returns the number of elements in the collection.
        ''' </summary>
        ''' <value>The number of elements.</value>
        Public ReadOnly Property Count() As Integer
            Get
                ' Return our count
                Return myCount
            End Get
        End Property
        ''' <summary>
        ''' Gets the first element in the collection.
        ''' </summary>
        ''' <value>The first element.</value>
        Public ReadOnly Property First() As T
            Get
                ' Return the first element of the base collection
                Return myBaseFirst
            End Get
        End Property
#End Region

#Region "IEnumerable(Of T) Implementation"
        ''' <summary>
        ''' Gets an enumerator for this collection.
        ''' </summary>
        ''' <returns>An enumerator.</returns>
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            ' Return the enumerator
            Return myBaseCollection.GetEnumerator()
        End Function
        ''' <summary>
        ''' Gets the base enumerator for a read-only collection.
        ''' </summary>
        ''' <returns>A enumerator.</returns>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Returns the source's own enumerator, not a wrapper.
            Return GetEnumerator()
        End Function
#End Region

    End Class

End Namespace
