''' <summary>
''' Signature for a handler that is called with one event log item's arguments.
''' </summary>
Public Delegate Sub EventLogItemAddedEventHandler(e As EventLogItemEventArgs)
