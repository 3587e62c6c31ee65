' Gives Tables a private parameterless constructor, so the compiler generates no implicit public
' one.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Simplebim.Developer.Core.Libraries.IFC4
  Partial Public Class Tables
    Private Sub New()
    End Sub

  End Class

End Namespace
