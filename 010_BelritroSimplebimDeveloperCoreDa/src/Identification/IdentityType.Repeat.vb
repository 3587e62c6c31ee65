Namespace Identification
''' <summary>
''' 
''' </summary>
Public Enum IdentityType
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Named = 1

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Semantic = 2

End Enum
End Namespace
