Namespace DataModelView

End Namespace
