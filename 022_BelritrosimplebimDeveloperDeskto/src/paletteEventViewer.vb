' Shows a live log of application events in a palette. Load subscribes to the application's
' event-log notifications and Unload detaches the same handler, so they must be paired. Each
' notification adds one row to udsEvents holding the event type, its message, the time since the
' previous event and the change in process working set since then. The stopwatch and the last
' working-set value carry state from one event to the next.
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Players


Public Class paletteEventViewer

  Implements IPaletteModule
  ''' <summary>
  ''' Zero means no event has been handled yet, so the first row gets an empty memory column.
  ''' </summary>
  Private _lastWorkingSet As Long
 Private _stopwatch As New Stopwatch
  Public ReadOnly Property Guid As Guid Implements IModule.Guid
    Get
      Return New Guid("B39CEC6C-77BE-1ECE-0BD1-DBCC98EFF1B4")
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property Name As String Implements IModule.Name
    Get
      Return "Events"
    End Get
  End Property



  Public ReadOnly Property Description As String Implements IModule.Description
    Get
      Return "Events Viewing"
    End Get
  End Property

  Public Overloads ReadOnly Property Image As Bitmap Implements IModule.Image
    Get
      Return Nothing
    End Get
  End Property

  Private _instanceGuid As Guid
  Public Overloads ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
    Get
      ' Created on first read and kept, so every later read returns the same identifier for this
      ' instance.
      If _instanceGuid = Guid.Empty Then _instanceGuid = Guid.NewGuid()
      Return _instanceGuid
    End Get
  End Property

  Public Overloads ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
    Get
      ' The module is its own control, so the host places this same object in the palette.
      Return Me
    End Get


  End Property

  Private WithEvents _modelPlayer As Players.SingleModelPlayer
  Public Overloads Sub SetPlayer(modelPlayer As Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
    _modelPlayer = modelPlayer
  End Sub

  Public Shadows Sub Load() Implements IPaletteModule.Load

    AddHandler Application.EventLogItemAdded, AddressOf Application_EventLogItemAdded

  End Sub

  Public Overloads Sub Unload() Implements IPaletteModule.Unload
    RemoveHandler Application.EventLogItemAdded, AddressOf Application_EventLogItemAdded

  End Sub

  Private Sub Application_EventLogItemAdded(e As EventLogItemEventArgs)
    Dim DeltaTime As String
    ' The first event only starts timing and leaves the delta column empty.
    If _stopwatch.IsRunning Then
      DeltaTime = _stopwatch.Elapsed.ToString
    Else
      DeltaTime = ""
      _stopwatch.Start()
    End If


    Dim MemoryDelta As String
    If _lastWorkingSet = 0 Then
      MemoryDelta = ""
    Else
      ' Bytes are divided by 1000, so a rise from 50,000,000 to 50,512,000 shows as "512.00 kb",
      ' and a drop shows as negative.
      MemoryDelta = ((Host.ApplicationInstance.CurrentProcess.Info.WorkingSet - _lastWorkingSet) / 1000).ToString("0.00") & " kb"

    End If

    Dim ultraDataRow = udsEvents.Rows.Add()

    ultraDataRow("EventType") = e.Type.ToString
    ultraDataRow("EventText") = e.Message
    ultraDataRow("EventDeltaTime") = DeltaTime
    ultraDataRow("EventLoad") = MemoryDelta
    ' Restarting here makes the next row's time and memory deltas measure from this event.
    _stopwatch.Reset()
    _stopwatch.Start()
    _lastWorkingSet = Host.ApplicationInstance.CurrentProcess.Info.WorkingSet
  End Sub

End Class
