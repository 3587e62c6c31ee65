' Event data for an added row view group; all of its content comes from the base class.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
    Public Class RowViewGroupAddedEventArgs
    Inherits RowViewGroupEventArgsBase

    Friend Sub New(item As RowViewGroup)
      MyBase.New(item)


    End Sub
  End Class
End Namespace
