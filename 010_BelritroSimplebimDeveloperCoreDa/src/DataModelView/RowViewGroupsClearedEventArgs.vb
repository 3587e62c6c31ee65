' Empty event data; raising the event is the whole signal.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class RowViewGroupsClearedEventArgs
    Inherits EventArgs


    Public Sub New()


    End Sub


  End Class
End Namespace
