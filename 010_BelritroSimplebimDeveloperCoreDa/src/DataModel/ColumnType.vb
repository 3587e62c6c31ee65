Namespace DataModel
Namespace Columns
''' <summary>
''' Defines general column type of group of types
''' </summary>
''' <remarks></remarks>
Public Enum ColumnType
  ''' <summary>
  ''' Unknown is 0 and Boolean is pinned to 2, so no member holds 1.
  ''' </summary>
  Unknown

  ''' <summary>
  ''' Boolean
  ''' </summary>
  ''' <remarks></remarks>
  [Boolean] = 2
  ''' <summary>
  ''' Double (should be the preferred type if not specified otherwise)
  ''' </summary>
  ''' <remarks></remarks>
  [Double]

  ''' <summary>
  ''' Integer
  ''' </summary>
  ''' <remarks></remarks>
  [Integer]

  Logical

  ''' <summary>
  ''' The string value type
  ''' </summary>
  ''' <remarks></remarks>
  [String]
  Reference

  ''' <summary>
  ''' Aggregated value cells of any class which references some value cells within the same class. 
  ''' </summary>
  ''' <remarks></remarks>
  ReferencedBy

  ''' <summary>
  ''' MeasureValue is 9. Mixed is pinned to 11, so 10 is unused and Binary follows as 12.
  ''' </summary>
  MeasureValue
  ''' <summary>
  ''' Mixed of any class
  ''' </summary>
  ''' <remarks></remarks>
  Mixed = 11

  Binary

End Enum
End Namespace
End Namespace
