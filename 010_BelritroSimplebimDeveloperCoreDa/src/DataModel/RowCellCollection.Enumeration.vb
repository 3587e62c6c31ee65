' Makes RowCellCollection an abstract sequence of cells: derived classes supply the typed
' enumerator and the untyped one forwards to it. Clear does nothing here unless a derived class
' overrides it.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.DataModelExtensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Util
Imports Belritro.Simplebim.Developer.Core.Math

Namespace DataModel
  Partial Public MustInherit Class RowCellCollection
#Region "Interfaces"
    Implements IEnumerable(Of Cell)

    Public MustOverride Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator
    ''' <summary>
    ''' Forwarding makes a loop over the untyped IEnumerable yield the same cells as the typed
    ''' enumerator.
    ''' </summary>
    Public Overridable Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clears the collection.
    ''' </summary>
    Public Overridable Sub Clear()
    End Sub
#End Region

#Region "Data"

#End Region

  End Class

End Namespace
