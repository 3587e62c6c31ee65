''' <summary>
''' Declares a class with no members of its own, placed outside the DataModelView namespace.
''' </summary>
Public Class TableViewRemovedEventArgs

End Class
