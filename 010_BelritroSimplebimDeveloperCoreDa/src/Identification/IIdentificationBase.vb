Namespace Identification
''' <summary>
''' An owner of identities keyed by an integer (a table): its key, cube and model, and the removal of
''' an identity by key. Written from Table_Base's Implements clauses.
''' </summary>
Friend Interface IIdentificationBase

  ReadOnly Property KeyValue() As Integer
  ReadOnly Property Cube() As Cube
  ReadOnly Property Model() As DataModel.Model
  Sub UnregisterIdentity(ByVal keyValue As Integer)

End Interface
End Namespace
