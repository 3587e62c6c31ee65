Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Public Class FlattenHelper

    Friend Shared Sub CheckAndCreateColumnForClass(ByVal flatModel As Model, ByVal originTable As Table, ByVal flatTable As Table, ByVal schema As String, ByVal ifcClass As String, ByVal definitionName As String, ByVal classificationName As String, ByVal layerName As String, ByVal classificationClassSourceKey As String, ByVal classificationReferenceName As String)

        'classification
        Dim baseIdentity As SemanticIdentity
        Dim typeIdentity As SemanticIdentity

        baseIdentity = Identities.GetFlatClassificationReferenceIdentity(schema, ifcClass, definitionName, classificationName, layerName, classificationReferenceName, classificationClassSourceKey, flatModel.Cube)
        typeIdentity = Identities.GetFlatClassificationReferenceIdentityForType(schema, ifcClass, definitionName, classificationName, layerName, classificationReferenceName, classificationClassSourceKey, flatModel.Cube)

        'add the column for the classification class or reference to the new table
        If originTable.Columns.Contains(baseIdentity.Key) = True Then
            flatTable.Columns.Add(baseIdentity, ColumnType.Reference)

        ElseIf originTable.Columns.Contains(typeIdentity.Key) = True Then
            flatTable.Columns.Add(typeIdentity, ColumnType.Reference)

        End If

    End Sub

    Friend Shared Sub CheckAndCreateColumnsForMaterial(ByVal flatModel As Model, ByVal originTable As Table, ByVal flatTable As Table, ByVal schema As String, ByVal ifcClass As String, ByVal definitionName As String)

        'add the column for the material to the new table
        Dim materialIdent As SemanticIdentity
        Dim typeMaterialIdent As SemanticIdentity

        materialIdent = Identities.GetFlatMaterialIdentity(schema, ifcClass, definitionName, flatModel.Cube)
        typeMaterialIdent = Identities.GetFlatMaterialIdentityForType(schema, ifcClass, definitionName, flatModel.Cube)

        ' As with classifications, a material on the element hides the material on its type, and
        ' nothing is added when neither exists.
        If originTable.Columns.Contains(materialIdent.Key) = True Then
            flatTable.Columns.Add(materialIdent, ColumnType.Reference)

        ElseIf originTable.Columns.Contains(typeMaterialIdent.Key) = True Then
            flatTable.Columns.Add(typeMaterialIdent, ColumnType.Reference)

        End If

    End Sub

    Friend Shared Sub TransferCellValue(ByVal realTable As Table, ByVal realColumn As ColumnBase, ByVal realRow As Row, ByVal flatTable As Table, ByVal flatRow As Row, ByVal ifcVersion As IfcVersion)

        Dim flatColumn As ColumnBase = Nothing

        'get or create the flat column
        Dim flatIdentity = Identities.GetFlatIdentity(realColumn, ifcVersion)

        ' A flat column that already exists for this identity is reused, so several real tables
        ' can feed the same flat column.
        If flatTable.Columns.Contains(flatIdentity.Key) Then
            flatColumn = flatTable.Columns.Item(flatIdentity.Key)
        Else
            Select Case realColumn.ColumnType
                Case ColumnType.ReferencedBy
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.ReferencedBy, realColumn.AggregationType)
                Case ColumnType.Reference
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.Reference, realColumn.AggregationType)
                Case ColumnType.Date
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.Date, realColumn.AggregationType)
                Case ColumnType.Integer
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.Integer, realColumn.AggregationType)
                Case ColumnType.MeasureValue
                    ' Measure columns take their unit type from the real column. The aggregation
                    ' type is copied from the real column for every column type.
                    flatColumn = flatTable.Columns.Add(flatIdentity, DirectCast(realColumn, MeasureValueColumnBase).UnitType, realColumn.AggregationType)
                Case ColumnType.String
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.String, realColumn.AggregationType)
            End Select
        End If

        'copy the value
        Dim realCell = realRow.Cells.Item(realColumn.Key)
        ' Only cells with a value are copied. For any other status the flat row gets no cell in
        ' that column.
        If realCell.Status = CellStatus.HasValue Then
            flatRow.Cells.Add(flatColumn.Key, realCell.Value)
        End If

    End Sub

    ''' <summary>
    ''' Returns the source key of the version or if no version data is available, then it returns the Belritro source key.
    ''' </summary>
    ''' <param name="column">The column to evaluate.</param>
    ''' <param name="model">The model.</param>
    Friend Shared Function GetSourceKey(ByVal column As ColumnBase, ByVal model As Model) As String

        ' The BSI identification source is searched across all identities before the Belritro
        ' source is tried. A column that carries both returns the BSI source key.
        For Each ident In column.Identities
            If DirectCast(DirectCast(ident, SemanticIdentity).Source, IdentificationGroupBase).SourceKey = DC.Identities.GetBsiIdentificationSource(model.Cube).SourceKey Then
                Return ident.SourceKey
            End If
        Next

        For Each ident In column.Identities
            If DirectCast(DirectCast(ident, SemanticIdentity).Source, IdentificationGroupBase).SourceKey = DC.Identities.GetBelritroIdenitificationSource(model).SourceKey Then
                Return ident.SourceKey
            End If
        Next

        ' Neither the BSI nor the Belritro source was found among the column's identities.
        Return Nothing

    End Function

    ''' <summary>
    ''' Links every row referenced from realRow back to flatRow through the column for FlatIdentity
    ''' in the referenced row's table.
    ''' </summary>
    Friend Shared Sub TransferData(ByRef realTable As Table, ByRef realRow As Row, ByRef flatTable As Table, ByRef flatRow As Row, ByRef model As Model, ByRef FlatIdentity As SemanticIdentity, ByRef SimplebimReferenceIdentity As SemanticIdentity)

        Dim realReferenceValues As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
        Dim realReferenceRow As Row
        Dim realInfoColumn As ColumnBase
        Dim flatReferenceList As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
        Dim flatReferenceColumn As ColumnBase

        ' The referenced-by column is looked up on the real table, not on the flat table, by the
        ' key of SimplebimReferenceIdentity.
        flatReferenceColumn = DirectCast(realTable.Columns.Item(SimplebimReferenceIdentity.Key), ReferencedByColumn)

        If flatReferenceColumn IsNot Nothing Then

            'get the reference list
            realReferenceValues = DirectCast(realRow.Cells.Item(flatReferenceColumn.Key).Value, Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList)

            If realReferenceValues Is Nothing = False Then

                'check if the real reference value points to a table row, which also includes the information column
                'if so, then add a reference to the flat row to that table row
                For Each referenceValue In realReferenceValues
                    ' A reference value that resolves to no row is skipped.
                    realReferenceRow = model.Helper.GetTableRow(referenceValue)
                    If realReferenceRow Is Nothing = False Then

                        'get the real info column
                        realInfoColumn = realReferenceRow.Table.Columns(FlatIdentity.Key)

                        If realInfoColumn Is Nothing = False Then

                            'use the already available reference value list
                            flatReferenceList = DirectCast(realReferenceRow.Cells.Item(realInfoColumn.Key).Value, Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList)
                            If flatReferenceList Is Nothing Then
                                flatReferenceList = New Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList()
                            End If
                            ' The flat row is appended to the list the referenced row already
                            ' holds (or to a new list when it holds none) and the list is written back, so earlier flat rows that point
                            ' to the same referenced row keep their links.
                            flatReferenceList.Add(flatTable.Key, flatRow.Key) 'add the current flat row to the reference list
                            realReferenceRow.Cells.Add(realInfoColumn.Key, flatReferenceList)

                        End If

                    End If

                Next

            End If
        End If

    End Sub

End Class
End Namespace
