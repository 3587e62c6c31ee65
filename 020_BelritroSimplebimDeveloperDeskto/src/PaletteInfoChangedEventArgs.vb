''' <summary>
''' Holds one info string, stored unchecked and read-only afterwards.
''' </summary>
Public Class PaletteInfoChangedEventArgs
#Region "Properties"
  Public ReadOnly Property Info() As String
#End Region

#Region "Initialization"
  Public Sub New(info As String)
    Me.Info = info
  End Sub
#End Region
End Class
