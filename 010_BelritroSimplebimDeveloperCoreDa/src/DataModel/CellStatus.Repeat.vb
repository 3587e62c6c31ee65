Namespace DataModel
''' <summary>
''' Defines cell status on including exception reasons
''' </summary>
''' <remarks></remarks>
Public Enum CellStatus
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Unknown = 0

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Available = 1

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Unavailable = -1

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Unsupported = -2

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Notimplemented = -3
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Failed = -4
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  InvalidColumn = -5
End Enum
End Namespace
