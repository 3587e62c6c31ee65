' Whether an identity is named or semantic; zero matches no member.
Namespace Identification
Public Enum IdentityType
    Named = 1
    Semantic = 2
End Enum
End Namespace
