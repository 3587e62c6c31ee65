' Pluggable test of whether two row groups are equal, identified by Guid and Name, whose settings
' are read from and written to a string.
Namespace DataModel
Public Interface IRowGroupEqualityComparer

    ReadOnly Property Guid() As Guid
    ReadOnly Property Name() As String
    Sub ConfigureFromString(ByVal value As String)
    Function GetConfigurationAsString() As String
    Function AreEqual(ByVal first As RowGroupBase, ByVal second As RowGroupBase) As Boolean

End Interface
End Namespace
