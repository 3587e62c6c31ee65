Namespace Identification
''' <summary>
''' 
''' </summary>
Public Enum SemanticLevel
  ''' <summary>
  ''' Industry wide global standard specification
  ''' </summary>
  [Global] = 1
  ''' <summary>
  ''' Region or country wide global standard specification
  ''' </summary>
  Region = 2
  ''' <summary>
  ''' Organization or enterprise specific standard specification
  ''' </summary>
  Organization = 3
  ''' <summary>
  ''' Project specific identification
  ''' </summary>
  Project = 4
  ''' <summary>
  ''' User created item
  ''' </summary>
  User = 5
  ''' <summary>
  ''' Ad hoc created item
  ''' </summary>
  AdHoc = 6
  ''' <summary>
  ''' User created item
  ''' </summary>
  Other = 7
End Enum
End Namespace
