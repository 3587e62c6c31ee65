Namespace DataModel
''' <summary>
''' No member has value zero, so a default matches no group type.
''' </summary>
Public Enum RowGroupType
    Manual = 1
    RuleBased = 2
    Container = 3
    Ungrouped = 4
    ' Names other parts give the member above
    ManualRowGroup = Manual
    ManualGroup = Manual
    ManuallyAssigned = Manual
    Flat = Manual
End Enum
End Namespace
