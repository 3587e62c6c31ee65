' Joins query branches with AND (1) or OR (2), stored as a Byte.
Namespace Query
Public Enum QueryBranchLogic As Byte
    [AND] = 1
    [OR]
End Enum
End Namespace
