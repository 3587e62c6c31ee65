''' <summary>
''' Holds one caption string, stored unchecked by the constructor and read-only afterwards.
''' </summary>
Public Class PaletteCaptionChangedEventArgs
#Region "Properties"
  Public ReadOnly Property Caption() As String
#End Region

#Region "Initialization"
  Public Sub New(caption As String)
    Me.Caption = caption
  End Sub
#End Region
End Class
