''' <summary>
''' Informasjon til hendelsen som tilkalles når valideringen er lastet inn.
''' </summary>
Public Class ValidationResultsLoadedEventArgs

#Region " Variables "

  ''' <summary>
  ''' Etter å ha lastet valideringsresultater, blir et element i panelet valgt.
  ''' Denne verdien indikerer hvilken modellvisning for å velge basert på validering.
  ''' </summary>
  Private _modelViewReloadGuid As Guid

  Friend Sub New(modelViewReloadGuid As Guid)
    _modelViewReloadGuid = modelViewReloadGuid
  End Sub

#End Region

#Region " Public properties "

  ''' <summary>
  ''' Henter om en modellvisning er angitt som skal brukes ved pålasting.
  ''' </summary>
  Public ReadOnly Property HasModelViewReloadGuid As Boolean
    Get
      ' Guid.Empty marks that no model view was named. Any other value counts as given, even one
      ' that matches no view.
      Return Not _modelViewReloadGuid.Equals(Guid.Empty)
    End Get
  End Property

  ''' <summary>
  ''' Etter å ha lastet valideringsresultater, blir et element i panelet valgt.
  ''' Denne verdien indikerer hvilken modellvisning for å velge basert på validering.
  ''' </summary>
  Public ReadOnly Property ModelViewReloadGuid As Guid
    Get
      Return _modelViewReloadGuid
    End Get
  End Property

#End Region

End Class
