' Carries no data; raising the event is the whole signal.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class RowViewGroupFilteredInClearedEventArgs
    Inherits EventArgs


    Public Sub New()


    End Sub


  End Class
End Namespace
