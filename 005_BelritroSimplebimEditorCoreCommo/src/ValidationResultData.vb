Imports System.Drawing

''' <summary>
''' Validering resultat informasjon.
''' </summary>
Public Class ValidationResultData

#Region " Variables "

  ''' <summary>
  ''' Verifisert resultat.
  ''' </summary>
  Private _status As ValidationStatus

  ''' <summary>
  ''' Verifikasjonstype.
  ''' </summary>
  Private _type As ValidationResultType

  ''' <summary>
  ''' Verifikasjonstittelen.
  ''' </summary>
  Private _title As String

  ''' <summary>
  ''' Verifikasjonsmeldingen.
  ''' </summary>
  Private _message As String

#End Region

#Region " Internal methods "

  ''' <summary>
  ''' Setter verifisert resultat.
  ''' </summary>
  ''' <param name="value">Ny verdi.</param>
  Friend Sub SetStatus([value] As ValidationStatus)
    ' No check is made on the value, so a status can be set back to Unknown, which makes
    ' IsValidated False again.
    _status = [value]
  End Sub

  ''' <summary>
  ''' Setter verifikasjonstype.
  ''' </summary>
  ''' <param name="value">Ny verdi.</param>
  Friend Sub SetType([value] As ValidationResultType)
    _type = [value]
  End Sub

  ''' <summary>
  ''' Setter verifikasjonstittelen.
  ''' </summary>
  ''' <param name="value">Ny verdi.</param>
  Friend Sub SetTitle([value] As String)
    _title = [value]
  End Sub

  ''' <summary>
  ''' Setter verifisert melding.
  ''' </summary>
  ''' <param name="value">Ny verdi.</param>
  Friend Sub SetMessage([value] As String)
    _message = [value]
  End Sub

#End Region

#Region " Public properties "

  ''' <summary>
  ''' Henter om verifikasjonen har blitt gjennomført.
  ''' </summary>
  Public ReadOnly Property IsValidated As Boolean
    Get
      ' NotValidated and Unknown mean the check has not run. Passed, Warning, Failed and any other
      ' value all count as validated, so a failed check still reports True.
      Select Case _status
        Case ValidationStatus.NotValidated, ValidationStatus.Unknown
          Return False
        Case Else
          Return True
      End Select
    End Get
  End Property

  ''' <summary>
  ''' Henter verifisert resultat.
  ''' </summary>
  Public ReadOnly Property Status As ValidationStatus
    Get
      Return _status
    End Get
  End Property

  ''' <summary>
  ''' Henter verifikasjonstype.
  ''' </summary>
  Public ReadOnly Property Type As ValidationResultType
    Get
      Return _type
    End Get
  End Property

  ''' <summary>
  ''' Henter verifikasjonstittelen.
  ''' </summary>
  Public ReadOnly Property Title As String
    Get
      ' Title and message stay Nothing until their setters are called.
      Return _title
    End Get
  End Property

  ''' <summary>
  ''' Henter verifikasjonsmeldingen.
  ''' </summary>
  Public ReadOnly Property Message As String
    Get
      Return _message
    End Get
  End Property

  ''' <summary>
  ''' Henter representativt ikon for verifiseringens status.
  ''' </summary>
  Public ReadOnly Property Image16 As Image
    Get
      ' Unknown, or any status without a case here, falls through to Bitmap16.Empty.
      Select Case Status
        Case ValidationStatus.Passed
          Return Bitmap16.ValidationPassed
        Case ValidationStatus.Warning
          Return Bitmap16.ValidationWarning
        Case ValidationStatus.Failed
          Return Bitmap16.ValidationFailed
      End Select
      Return Bitmap16.Empty
    End Get
  End Property

#End Region

End Class
