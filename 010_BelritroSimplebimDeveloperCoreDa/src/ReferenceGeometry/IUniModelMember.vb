' Written for part 010 from Actor3D.vb, which only stores and hands out the value it reads from its
' reference geometry (UniModelMember); nothing calls a member on it. Nothing in the first commit declares it.
Namespace ReferenceGeometry
    Public Interface IUniModelMember
    End Interface
End Namespace
