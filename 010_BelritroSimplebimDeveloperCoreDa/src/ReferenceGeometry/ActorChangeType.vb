' Actor change kinds are numbered from one, leaving zero unassigned.
Namespace ReferenceGeometry
Public Enum ActorChangeType As Integer
    Added = 1
    Modified = 2
    Removed = 3
End Enum
End Namespace
