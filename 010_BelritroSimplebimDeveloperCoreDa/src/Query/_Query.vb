Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Query


''' <summary>
''' Define the content/value comparison behaviour
''' </summary>
''' <remarks></remarks>
Public Enum LogicalOperator
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Exist = 1

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NoExist = 2

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Equal = 3

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotEqual = 4

End Enum

''' <summary>
''' Define the content/value comparison behaviour
''' </summary>
''' <remarks></remarks>
Public Enum NumericOperator
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Unknown

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Exist
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotExist
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Equal
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotEqual
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  GreaterThan
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  GreaterThanOrEqualTo
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  LessThan
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  LessThanOrEqualTo
End Enum

''' <summary>
''' Unknown through NotEndsWith take the implicit values 0 to 8. Like is 9, Match 10, NotLike 11 and
''' NotMatch 12, so declaration order differs from numeric order. A member added after NotEndsWith
''' would silently take 9 and collide with Like. Equal is 1 here but 3 in NumericOperator and
''' LogicalOperator, so never convert operators between these enums by number.
''' </summary>
Public Enum StringOperator
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Unknown

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Equal

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotEqual

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Contains

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotContains

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  StartsWith

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotStartsWith

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  EndsWith

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotEndsWith

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  [Like] = 9

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotLike = 11

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Match = 10

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  NotMatch = 12

End Enum

''' <summary>
''' Property defines the SQL expansion of a single collection
''' </summary>
''' <remarks></remarks>
Public Enum SampleExpansionType
  ''' <summary>
  '''
  ''' </summary>
  Undefined
  ''' <summary>
  '''
  ''' </summary>
  None

  ''' <summary>
  '''
  ''' </summary>
  ''' <remarks></remarks>
  SampleTablesAllRows

  ''' <summary>
  ''' These take the implicit values 3 and 4. Appending after them keeps every existing value
  ''' unchanged.
  ''' </summary>
  SampleTablesFilteredRows
  AnyTablesFilteredRows
End Enum

Namespace SearchValue
End Namespace
End Namespace
