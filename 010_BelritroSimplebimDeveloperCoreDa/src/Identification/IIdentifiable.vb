Namespace Identification
''' <summary>
''' An owner of identities (a column) as its identity collection sees it: the identity registry,
''' plus the cube and model the identities belong to. Written from ColumnBase's Implements clauses.
''' </summary>
Friend Interface IIdentifiable
  Inherits IIdentityRegistry

  ReadOnly Property IdentityCube() As Cube
  ReadOnly Property IdentityModel() As DataModel.Model

End Interface
End Namespace
