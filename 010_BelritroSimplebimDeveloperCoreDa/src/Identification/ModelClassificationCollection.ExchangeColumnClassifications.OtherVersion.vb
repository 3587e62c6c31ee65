Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports System.Collections.Generic

Namespace Identification

  ''' <summary>
  ''' The ModelClassificationCollection represents a collection of ClassificationBase-objects being assigned to a Model instance.
  ''' Through this, it enables access to the ClassificationBase-objects being assigned directly or indirectly (by using any
  ''' child classification with any classification) 
  ''' to a Table, to a Column or to a ColumnClassificationCollection.
  ''' </summary>
  Public NotInheritable Class ModelClassificationCollection
    Implements IEnumerable(Of ClassificationBase)

    ''' <summary>
    ''' Removes the classifications used by targetColumn and sourceColumn from the index and registers
    ''' the classifications of sourceColumn for targetColumn and the classifications of targetColumn for sourceColumn.
    ''' </summary>
    ''' <param name="targetColumn">the column, that get, after executing this procedure, all classifications used by the sourceColumn.</param>
    ''' <param name="sourceColumn">must not be nothing</param>
    Friend Sub ExchangeColumnClassifications(ByVal targetColumn As ColumnBase, ByVal sourceColumn As ColumnBase)

      ' Below this build level the exchange does nothing, and both columns keep their current
      ' index entries.
      If CurrentTrixBuild.Actual < [Identity].IdentificationVersion.Trix_V01_00_00_CompleteImplementation Then
        Return
      End If

      ' All removals run before any registration. If target and source share a classification,
      ' registering it for the target first would let the later removal pass drop it again. These
      ' calls touch only this model's indexes, so each loop reads the column's own classification
      ' collection.
      For Each classificationItem As ClassificationBase In DirectCast(targetColumn.Classifications, ColumnClassificationCollection)
        Me.ColumnIsNotClassifiedBy(classificationItem.GetKey, targetColumn)
      Next

      For Each classificationItem As ClassificationBase In DirectCast(sourceColumn.Classifications, ColumnClassificationCollection)
        Me.ColumnIsNotClassifiedBy(classificationItem.GetKey, sourceColumn)
      Next

      ' Registration cannot collide, because both columns were cleared from the index above. A
      ' classification dropped from oClassifications during removal is added back here by
      ' AddClassification.
      For Each classificationItem As ClassificationBase In DirectCast(sourceColumn.Classifications, ColumnClassificationCollection)
        Me.ColumnIsClassifiedBy(classificationItem, targetColumn)
      Next

      For Each classificationItem As ClassificationBase In DirectCast(targetColumn.Classifications, ColumnClassificationCollection)
        Me.ColumnIsClassifiedBy(classificationItem, sourceColumn)
      Next

    End Sub

End Class

End Namespace
