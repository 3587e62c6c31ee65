Namespace DataModelView

''' <summary>
''' The implicit values run from Unknown 0 to InScopeFilteredIn 3, so reordering the members changes
''' them.
''' </summary>
Public Enum ModelViewItemStatus

  ''' <summary>
  ''' Default value, e.g. new added elements
  ''' </summary>
  Unknown = 0

  ''' <summary>
  ''' Generally filtered out, e.g. by scope settings
  ''' </summary>
  OutOfScope

  ''' <summary>
  ''' Not filtered and filtered out by filter
  ''' </summary>
  InScopeFilteredOut

  ''' <summary>
  ''' Not filtered and filtered in by filter
  ''' </summary>
  InScopeFilteredIn

End Enum
End Namespace
