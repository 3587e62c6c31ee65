Namespace DataModel


''' <summary>
''' Describes the access permission for a table
''' </summary>
''' <remarks></remarks>
Public Enum TableType
  ''' <summary>
  ''' The table is read/write fully accessible
  ''' </summary>
  ''' <remarks></remarks>
  FullAccess = 1

  ''' <summary>
  ''' Experimental
  ''' </summary>
  ''' <remarks></remarks>
  MemoryStream = 5

End Enum
End Namespace
