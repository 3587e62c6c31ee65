Namespace DataModel
''' <summary>
''' No member has value zero, so a default matches no group type.
''' </summary>
Public Enum RowGroupType
    Manual = 1
    RuleBased = 2
    Container = 3
    Ungrouped = 4
End Enum
End Namespace
