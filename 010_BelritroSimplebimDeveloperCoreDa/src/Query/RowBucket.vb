' A named group of rows that takes all of its row storage from RowCollection.
Namespace Query

  Public NotInheritable Class RowBucket
    Inherits RowCollection

    Public Sub New(name As String)
      Me.Name = name
    End Sub

    Public Property Name As String

  End Class

End Namespace
