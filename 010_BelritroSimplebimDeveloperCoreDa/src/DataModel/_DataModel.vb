Namespace DataModel

End Namespace
