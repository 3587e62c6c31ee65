''' <summary>
''' Returns collected event log objects since the Start method. Not safe in try-catch. Use Stop after the try-block.
''' </summary>
''' <remarks>
''' Usage:
''' Dim col As New EventCollector
''' col.Start()
''' Try
'''     ..do something...
''' Catch
''' End Try
''' col.Stop()
''' </remarks>
Public Class EventCollector
    Implements IDisposable
    Implements IEnumerable(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)

    ''' <summary>
    ''' Holds every captured item in arrival order; Clear swaps in a new list, and Dispose sets it
    ''' to Nothing, after which Count and enumeration have no list to read.
    ''' </summary>
    Private mEventItems As List(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)

    Private mErrors As Integer
    Private mWarnings As Integer
    Private mInfos As Integer
    Private mDebugMessages As Integer
    ''' <summary>
    ''' Counts Start calls not yet matched by Stop; each Start adds another handler, so calling
    ''' Start twice records every event twice until Stop is called twice.
    ''' </summary>
    Private mSubscriptions As Integer

    Public Sub New()
        mEventItems = New List(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)
    End Sub

    Public Sub Start()
        AddHandler Belritro.Simplebim.Developer.Core.Application.EventLogItemAdded, New Belritro.Simplebim.Developer.Core.EventLogItemAddedEventHandler(AddressOf mApplication_EventLogItemAdded)
        mSubscriptions += 1
    End Sub

    Public Sub [Stop]()
        ' A new delegate to the same method on this instance compares equal to one added by Start,
        ' so this removes one of those subscriptions; the guard below keeps the counter at zero
        ' when Stop comes without a Start.
        RemoveHandler Belritro.Simplebim.Developer.Core.Application.EventLogItemAdded, New Belritro.Simplebim.Developer.Core.EventLogItemAddedEventHandler(AddressOf mApplication_EventLogItemAdded)
        If mSubscriptions > 0 Then mSubscriptions -= 1
    End Sub

    ''' <summary>
    ''' Resets the items and tallies only; active subscriptions stay, so collecting continues.
    ''' </summary>
    Public Sub Clear()
        mEventItems = New List(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)
        mErrors = 0
        mWarnings = 0
        mInfos = 0
        mDebugMessages = 0
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mEventItems.Count
        End Get
    End Property

    Public ReadOnly Property Errors() As Integer
        Get
            Return mErrors
        End Get
    End Property

    Public ReadOnly Property Warnings() As Integer
        Get
            Return mWarnings
        End Get
    End Property

    Public ReadOnly Property Infos() As Integer
        Get
            Return mInfos
        End Get
    End Property

    Public ReadOnly Property DebugMessages() As Integer
        Get
            Return mDebugMessages
        End Get
    End Property

    ''' <summary>
    ''' Every item is stored, but only the four listed types are tallied; for Error, Warning, Error
    ''' the result is Count 3, Errors 2, Warnings 1, and an item of any other type raises Count
    ''' alone.
    ''' </summary>
    Private Sub mApplication_EventLogItemAdded(ByVal e As Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)
        mEventItems.Add(e)
        Select Case e.Type
            Case Belritro.Simplebim.Developer.Core.EventLogItemType.Error
                mErrors += 1
            Case Belritro.Simplebim.Developer.Core.EventLogItemType.Warning
                mWarnings += 1
            Case Belritro.Simplebim.Developer.Core.EventLogItemType.Info
                mInfos += 1
            Case Belritro.Simplebim.Developer.Core.EventLogItemType.Debug
                mDebugMessages += 1
        End Select
    End Sub

    ''' <summary>
    ''' Enumerates the live list, so an event arriving during enumeration makes the List enumerator
    ''' throw; enumerate after Stop.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs) Implements System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs).GetEnumerator
        Return mEventItems.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Removes one handler per outstanding Start, so the shared event no longer refers
                ' to this instance.
                Do While mSubscriptions > 0
                    Me.Stop()
                Loop
                mEventItems = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
