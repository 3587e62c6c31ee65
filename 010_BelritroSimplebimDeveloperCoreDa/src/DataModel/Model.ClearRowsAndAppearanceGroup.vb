' Empties all rows from the model's tables and appends rows to the model's appearance groups.
Option Compare Text

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

  Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IComparable(Of Model)

    Public Sub ClearAllRowsFromAllTables()

      Me.ThrowIfDisposed()

      ' Unsafe row references stay enabled while rows are cleared and classification columns are
      ' then removed, and are turned off again afterwards.
      _enableUnsafeRowReferences = True

      For Each table As Table In Tables
        table.Rows.Clear()
      Next


      For Each table As Table In Tables
        table.RemoveClassificationColum()
      Next

      _enableUnsafeRowReferences = False

    End Sub

    Friend Sub AppendAppearanceGroup(group As Row)
      Groups.Add(group)
    End Sub

End Class

End Namespace
