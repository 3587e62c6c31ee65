Namespace DataModel
''' <summary>
''' 
''' </summary>
Public Enum RowGroupType As Integer
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks>Manually specified selection of related objects</remarks>
  Manual = 1

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks>Selection of related objects specified by a filter rule</remarks>
  RuleBased = 2

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks>The group is created from container elements and therefore is a real project structure based grouping</remarks>
  Container = 3


  ''' <summary>
  ''' Ungrouped takes the implicit value 4.
  ''' </summary>
  Ungrouped

End Enum
End Namespace
