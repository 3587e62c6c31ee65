Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Diagnostics.CodeAnalysis

Namespace DataModel

  Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of Model)

    Friend Sub OnRowGroupClassificationChanged(ByVal args As RowGroupClassificationChangedEventArgs)
      ' Temporary groups return before the group collection or any view is touched.
      If args.Group.IsTemporary Then
        Return
      End If
      ' The model's own group collection handles the classification change before any view does.
      Me.Groups.OnGroupClassificationChanged(args)
      For i As Integer = 0 To Me.Views.Count - 1
        Me.Views(i).OnRowGroupClassificationChanged(args)
      Next
      If args.Group.IsTemporary Then
        Return
      End If
      If Me.mCOmeXm17j Then
        If Me.JNLmcltWgp Then
          Me.xUBm8qwxnq.Add(args)
        End If
      Else
        RaiseEvent RowGroupClassificationChanged(Me, args)
      End If
    End Sub

End Class

End Namespace
