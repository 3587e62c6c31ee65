Imports System.Drawing

''' <summary>
''' Basisklasse for valideringsresultat.
''' </summary>
Public MustInherit Class ValidationResultBase

#Region " Variables "

  ''' <summary>
  ''' Informasjon om valideringsresultatet.
  ''' </summary>
  Private _resultData As ValidationResultData

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Standardkonstruktør.
  ''' </summary>
  Friend Sub New()
    ' The data object is created once and never replaced, so ResultData always hands out this same
    ' instance and readers see every later Set call.
    _resultData = New ValidationResultData()
  End Sub

#End Region

#Region " Protected methods "

  ''' <summary>
  ''' Setter verifisert resultat.
  ''' </summary>
  ''' <param name="item">Ny verdi.</param>
  Protected Sub SetStatus([item] As ValidationStatus)
    ' The data setters are Friend, so outside this assembly a result can only be changed through
    ' these protected methods.
    _resultData.SetStatus(value:=item)
  End Sub

  ''' <summary>
  ''' Setter verifikasjonstype og tittelen på verifikasjonen.
  ''' </summary>
  ''' <param name="type">Ny type.</param>
  ''' <param name="text">Ny verdi.</param>
  Protected Sub SetValidationTitle([type] As ValidationResultType, [text] As String)
    ' Type and title are always set together, so a derived class cannot change one without
    ' supplying the other.
    _resultData.SetType(value:=type)
    _resultData.SetTitle(value:=text)
  End Sub

  ''' <summary>
  ''' Setter valideringsmelding.
  ''' </summary>
  ''' <param name="item">Ny verdi.</param>
  Protected Sub SetValidationMessage([item] As String)
    _resultData.SetMessage(value:=item)
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Indikerer om verifikasjonen har blitt gjennomført.
  ''' </summary>
  Public ReadOnly Property IsValidated As Boolean
    Get
      Return _resultData.IsValidated
    End Get
  End Property

  ''' <summary>
  ''' Henter informasjon om valideringsresultatet.
  ''' </summary>
  Public ReadOnly Property ResultData As ValidationResultData
    Get
      ' This is the live instance rather than a snapshot, and the wrapper properties here read
      ' straight through it.
      Return _resultData
    End Get
  End Property

  ''' <summary>
  ''' Henter verifisert resultat.
  ''' </summary>
  Public ReadOnly Property Status As ValidationStatus
    Get
      Return _resultData.Status
    End Get
  End Property

  ''' <summary>
  ''' Henter verifikasjonstype.
  ''' </summary>
  Public ReadOnly Property ValidationType As ValidationResultType
    Get
      Return _resultData.Type
    End Get
  End Property

  ''' <summary>
  ''' Henter verifikasjonstittelen.
  ''' </summary>
  Public ReadOnly Property ValidationTitle As String
    Get
      Return _resultData.Title
    End Get
  End Property

  ''' <summary>
  ''' Henter valideringsmelding.
  ''' </summary>
  Public ReadOnly Property ValidationMessage As String
    Get
      Return _resultData.Message
    End Get
  End Property

  ''' <summary>
  ''' Henter representativt ikon for verifiseringens status.
  ''' </summary>
  Public ReadOnly Property Image16 As Image
    Get
      Return _resultData.Image16
    End Get
  End Property

#End Region

End Class
