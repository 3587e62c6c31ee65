' Assembly-internal contract for registering identities. CheckAddIdentity returns a Boolean, while
' unregistering goes by Integer hash code rather than by the identity object.
Namespace Identification
Friend Interface IIdentityRegistry

  Function CheckAddIdentity(ByVal identity As IdentityBase) As Boolean
  Sub RegisterIdentity(ByVal identity As IdentityBase)
  Sub UnregisterIdentity(ByVal hashcode As Integer)

End Interface
End Namespace
