' Copies special property values and material names from a source row into a row of a flat table.
' CopySpecialProperty finds the source column by its special property set key and creates a target
' column under the flat key the first time. Only string, double and integer values get a column,
' each with Distinct aggregation, and it then writes the value. AddMaterialNamesToRows follows the
' row's material key list. It hands each material layer's name to AddMaterialNames and passes
' material lists to AddMaterialListNames, which calls itself for lists nested inside lists. The
' three CopySpecialPropertiesSet methods each run CopySpecialProperty over a fixed series of set
' and property names (ten, four and eight calls).
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities

' Members of FlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Partial Public NotInheritable Class FlatLayer

    Private Sub CopySpecialProperty(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal psetName As String, ByVal propName As String, ByVal fromType As Boolean, ByVal model As DataModel.Model)

        Dim aggType As AggregationType
        Dim column As DataModel.ColumnBase = Nothing
        Dim identity As SemanticIdentity = Nothing
        Dim targetKey As String
        Dim colType As ColumnType

        ' The flat key, built from table, set and property name, decides whether the target column
        ' already exists. It is also the key used to find the column afterwards.
        targetKey = Identities.GetFlatSpecialPropertySetKey(table.Name, psetName, propName)

        ' The source column and cell are read before the existence check because the identity
        ' needs the cell's type name and the column's type name.
        Dim sourceColumn As DataModel.ColumnBase = sourceTable.Columns(Identities.GetSpecialPropertySetKey(psetName, propName))
        Dim sourceCell As DataModel.Cell = sourceRow.Cells(sourceColumn.Key)
        Dim typeName As String = sourceCell.TypeName
        Dim columnTypeName As String = sourceColumn.ColumnType.ToString()
        Dim value As DataModel.CellValueBase = sourceCell.Value

        If Not table.Columns.Contains(targetKey) Then

            If fromType Then
                identity = Identities.GetFlatSpecialPropertySetIdentity(table.Name, psetName, propName, typeName, columnTypeName, model)
            Else
                identity = Identities.GetFlatSpecialPropertySetIdentity(table.Name, psetName, propName, typeName, columnTypeName, model)
            End If

            colType = ColumnType.Unknown
            aggType = AggregationType.None

            ' Only these three value kinds give a column, all with Distinct aggregation. Any other
            ' kind leaves Unknown and None, so no column is added and the lookup below finds none.
            If TypeOf value Is DataModel.CellValues.StringValue Then
                colType = ColumnType.String
                aggType = AggregationType.Distinct
            ElseIf TypeOf value Is DataModel.CellValues.DoubleValue Then
                colType = ColumnType.Double
                aggType = AggregationType.Distinct
            ElseIf TypeOf value Is DataModel.CellValues.IntegerValue Then
                colType = ColumnType.Integer
                aggType = AggregationType.Distinct
            End If

            If colType <> ColumnType.Unknown And aggType <> AggregationType.None Then
                column = table.Columns.Add(identity, colType, aggType)
                Classify(column)
            End If

        End If

        ' The lookup by flat key covers both a column made just now and one made for an earlier
        ' row. When it yields Nothing, the row is left untouched.
        column = table.Columns(targetKey)

        ' AndAlso keeps the target cell from being read when there is no column. The value is
        ' written only when the target cell's status is not Available, so an available value is
        ' never replaced.
        If column IsNot Nothing AndAlso row.Cells(column.Key).Status <> DataModel.CellStatus.Available Then
            row.Cells.Add(column.Key, value)
        End If

    End Sub

    Private Sub AddMaterialNamesToRows(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal key As String, ByVal content As Boolean, ByVal model As DataModel.Model)

        Dim colKeyList As DataModel.ColumnBase = Nothing
        Dim mr As DataModel.Row = Nothing
        Dim colName As DataModel.ColumnBase = Nothing

        ' A source table without a material key list column adds nothing.
        If sourceTable.TryGetColumn("MaterialKeyList", colKeyList) Then

            Dim cell As DataModel.Cell = sourceRow.Cells(colKeyList.Key)

            If cell.Status = DataModel.CellStatus.Available Then

                Dim keyList As DataModel.CellValues.ReferenceValueList = CType(cell.Value, DataModel.CellValues.ReferenceValueList)

                ' The key list is resolved against the model into material rows. Each row must
                ' have an available Name cell before its name is used.
                For Each mr In keyList.Rows(model)

                    If mr.Table.TryGetColumnByName("Name", colName) Then

                        Dim c As DataModel.Cell = mr.Cells(colName.Key)

                        If c.Status = DataModel.CellStatus.Available Then
                            Dim itemValue As String = CType(c.Value, DataModel.CellValues.StringValue).Value
                            Dim itemTypeName As String = c.TypeName

                            ' Tables carrying the material layer identity pass their row's name to
                            ' AddMaterialNames. Material lists that fail IsSupportedType are
                            ' expanded entry by entry, and rows of any other kind are ignored.
                            If mr.Table.Identities.Contains(Identities.GetEntityIdentityKey("IfcMaterialLayer")) Then
                                AddMaterialNames(table, row, mr, key, itemValue, content, model)
                            ElseIf CType(mr.Table, DataModel.Table).Identities.Contains(Identities.GetEntityIdentityKey("IfcMaterialList")) AndAlso
                                    Not IsSupportedType(mr) Then
                                AddMaterialListNames(table, row, mr.Table, mr, key, content, model)
                            End If
                        End If
                    End If

                Next

            End If

        End If

    End Sub

    Private Sub AddMaterialListNames(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal key As String, ByVal content As Boolean, ByVal model As DataModel.Model)

        Dim material As DataModel.Row = Nothing
        ' The list column and, below, each material's name column are found by fixed keys on the
        ' tables involved.
        Dim colList As DataModel.ColumnBase = sourceTable.Columns("")

        Dim referenceList As DataModel.CellValues.ReferenceValueList = CType(sourceRow.Cells(colList.Key).Value, DataModel.CellValues.ReferenceValueList)

        ' A cell whose reference list is Nothing adds nothing.
        If referenceList IsNot Nothing Then

            For Each reference As DataModel.CellValues.ReferenceValue In referenceList

                ' References that TryGetRow cannot resolve in the model are skipped.
                If reference.TryGetRow(model, material) Then

                    Dim colName As DataModel.ColumnBase = material.Table.Columns("")
                    Dim itemValue As String = CType(material.Cells(colName.Key).Value, DataModel.CellValues.StringValue).Value

                    ' The entries branch the same way as in AddMaterialNamesToRows: a layer adds
                    ' its name, and an unsupported list is expanded by calling this method again
                    ' on the entry's own table and row.
                    If material.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then
                        AddMaterialNames(table, row, material, key, itemValue, content, model)
                    ElseIf material.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) AndAlso
                            Not IsSupportedType(material) Then
                        AddMaterialListNames(table, row, CType(material.Table, DataModel.Table), material, key, content, model)
                    End If

                End If

            Next

        End If

    End Sub

    Private Sub CopySpecialPropertiesSet1(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal fromType As Boolean, ByVal model As DataModel.Model)

        ' The calls run one after another on the same target row. Each one checks and, if needed,
        ' creates its own column, so none depends on another's result.
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

    End Sub

    Private Sub CopySpecialPropertiesSet2(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal fromType As Boolean, ByVal model As DataModel.Model)

        ' The same per-property copy as in the first set, here over four set and property pairs.
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

    End Sub

    Private Sub CopySpecialPropertiesSet3(ByVal table As DataModel.Table, ByVal row As DataModel.Row, ByVal sourceTable As DataModel.Table, ByVal sourceRow As DataModel.Row, ByVal fromType As Boolean, ByVal model As DataModel.Model)

        ' The same per-property copy, here over eight set and property pairs, each creating its
        ' column on first use.
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)
        CopySpecialProperty(table, row, sourceTable, sourceRow, "", "", fromType, model)

    End Sub

End Class
