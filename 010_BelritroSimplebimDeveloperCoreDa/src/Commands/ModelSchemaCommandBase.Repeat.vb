' Abstract model-level base that adds nothing beyond ModelCommandBase and keeps its Model level.
Namespace Commands
  Public MustInherit Class ModelSchemaCommandBase
    Inherits ModelCommandBase

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Protected Sub New()
      MyBase.New()
    End Sub
  End Class
End Namespace
