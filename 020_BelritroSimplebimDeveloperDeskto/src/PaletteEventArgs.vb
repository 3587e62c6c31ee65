''' <summary>
''' Identifies a palette by two Guids, one for the palette and one for its instance. Both are copied
''' in at construction and exposed read-only without validation.
''' </summary>
Public Class PaletteEventArgs
  Inherits EventArgs
#Region "Fields"
  Private _paletteGuid As Guid
  Private _instanceGuid As Guid
#End Region

#Region "Properties"
  Public ReadOnly Property PaletteGuid As Guid
    Get
      Return Me._paletteGuid
    End Get
  End Property

  Public ReadOnly Property InstanceGuid As Guid
    Get
      Return Me._instanceGuid
    End Get
  End Property
#End Region

#Region "Initialization"
  Public Sub New(ByVal paletteGuid As Guid, ByVal instanceGuid As Guid)
    Me._paletteGuid = paletteGuid
    Me._instanceGuid = instanceGuid
  End Sub
#End Region
End Class
