' Rebuilds a table's columns and its rows' cells from a stream section. LoadColumnsWithListTypes
' reads one table's column definitions, creating measure, value and reference columns and
' attaching the list types kept in the model settings. LoadCellCollection then fills row cells by
' column key, so the columns must exist first. In export mode, every table, identity,
' classification, column and row key from the stream is translated through the cube's maps, and
' each new column registers its old-to-new key in the cube for the cell pass; otherwise stream
' keys are reused directly.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel
    ''' <summary>
    ''' Collection of <see cref="Table"/>.
    ''' </summary>
    Public NotInheritable Class ModelTableCollection
        Implements IEnumerable(Of Table)

        Friend Sub LoadColumnsWithListTypes(reader As StreamSectionReader, isExportMode As Boolean)
            Dim tableKeyValue As Integer
            Dim table As Table
            Dim identityKeyValue As Integer
            Dim memberIdentityKeyValue As Integer
            Dim referencedIdentityKeyValue As Integer
            Dim classificationKeyValue As Integer
            Dim referencedColumnIdentityKeyValue As Integer
            Dim columnClassificationKeyValue As Integer
            Dim i As Integer
            Dim j As Integer
            Dim columnKeyValue As Integer
            Dim columnKind As Byte
            Dim valueColumnType As ColumnType
            Dim columnAggregation As AggregationType
            Dim identity As IdentityBase
            Dim referencedIdentity As IdentityBase
            Dim classification As ClassificationBase
            Dim referencedColumnIdentity As IdentityBase
            Dim unitName As String
            Dim columnUnitType As UnitType
            Dim unitDefinition As UnitDefinitionBase
            Dim column As ColumnBase
            Dim columnCount As Integer
            Dim referenceKind As ReferencedByColumnType
            Dim modelCube As Cube
            Dim modelSettings As NamedSettings
            Dim tableSettings As SettingsNode
            Dim integerValue As SettingsIntegerValue
            Dim listTypes As Dictionary(Of Integer, ListType)
            Dim columnListType As ListType

            column = Nothing
            modelSettings = Nothing
            tableSettings = Nothing
            integerValue = Nothing
            modelCube = m_myModel.Cube
            tableKeyValue = reader.ReadInt32()
            listTypes = New Dictionary(Of Integer, ListType)

            ' List types come from the model settings stored under the empty name. A node named by
            ' the stream table key holds integer values whose name is a stream column key and
            ' whose value is a ListType.
            If m_myModel.Settings.TryGetValue("", modelSettings) Then
                If modelSettings.Settings.TryGetNode(tableKeyValue.ToString(), tableSettings) Then
                    For Each settingsValue As SettingsValueBase In tableSettings.Values
                        If TypeOf settingsValue Is SettingsIntegerValue Then
                            integerValue = CType(settingsValue, SettingsIntegerValue)
                            ' CInt throws for a setting name that is not numeric, and
                            ' Dictionary.Add throws if two settings in the node share a name.
                            listTypes.Add(CInt(integerValue.Name), CType(integerValue.Value, ListType))
                        End If
                    Next
                End If
            End If

            If isExportMode Then
                ' Translation happens after the settings lookup, so the settings stay keyed by the
                ' stream key while the Item lookup uses the cube's key.
                tableKeyValue = modelCube.TranslateTableKey(tableKeyValue)
            End If
            table = Me.Item(tableKeyValue)
            columnCount = reader.ReadInt32()
            ' Reserves space for the column count just read, before the columns are added one by
            ' one.
            table.SetInitialColumnCapacity(columnCount)

            For i = 1 To columnCount
                columnKeyValue = reader.ReadInt32()

                ' The lookup uses the stream column key, before any translation; columns without a
                ' stored list type get ListType.Unknown.
                If listTypes IsNot Nothing AndAlso listTypes.ContainsKey(columnKeyValue) Then
                    columnListType = listTypes(columnKeyValue)
                Else
                    columnListType = ListType.Unknown
                End If

                identityKeyValue = reader.ReadInt32()
                If isExportMode Then
                    identityKeyValue = modelCube.TranslateIdentityKey(identityKeyValue)
                End If
                identity = modelCube.Identities(identityKeyValue)

                columnKind = reader.ReadByte()
                ' The kind byte selects the layout that follows. 22 is a measure column with
                ' aggregation, unit type and unit name; 21 is a value column with column type and
                ' aggregation; 23 is a reference column whose fields depend on its reference kind.
                ' Each layout starts with a section start mark.
                Select Case columnKind
                    Case 22
                        reader.Read_SectionStart()
                        columnAggregation = CType(reader.ReadInt32(), AggregationType)
                        columnUnitType = CType(reader.ReadInt32(), UnitType)
                        If isExportMode Then
                            column = table.Columns.Add(identity, columnUnitType, columnAggregation)
                            ' In export mode the column gets a fresh key, and the cube records the
                            ' mapping from stream key to new key so that LoadCellCollection's
                            ' TranslateColumnKey can find it. Outside export mode, AddWithKey
                            ' keeps the stream key.
                            modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                        Else
                            column = table.Columns.AddWithKey(identity, columnUnitType, columnAggregation, columnKeyValue)
                        End If

                        ' An empty unit name leaves the column with the unit type from the stream
                        ' and no override.
                        unitName = reader.ReadString()
                        If Not String.IsNullOrEmpty(unitName) Then
                            unitDefinition = Nothing
                            ' UnitType.Other wraps the raw name in an OtherUnit, while other types
                            ' resolve the name through Application.UnitUtility. When no definition
                            ' results, no override is set.
                            If columnUnitType = UnitType.Other Then
                                unitDefinition = New OtherUnit(unitName)
                            ElseIf columnUnitType = UnitType.SoundPressureLevel Then
                                If unitName = "" Then
                                    unitDefinition = New SoundPressureUnit(SoundPressureUnitName.Decibel)
                                End If
                            Else
                                unitDefinition = Application.UnitUtility.GetUnitDefinition(unitName)
                            End If

                            If unitDefinition IsNot Nothing Then
                                ' If the resolved unit has a different unit type than the stream
                                ' stated, the column's unit type is switched first, so that the
                                ' override matches it.
                                If CType(column, MeasureValueColumnBase).UnitType <> unitDefinition.UnitType Then
                                    CType(column, MeasureValueColumnBase).SetUnitType(unitDefinition.UnitType)
                                End If
                                CType(column, MeasureValueColumnBase).SetUnitOverride(unitDefinition)
                            End If
                        End If

                    Case 21
                        reader.Read_SectionStart()
                        valueColumnType = CType(reader.ReadInt32(), ColumnType)
                        columnAggregation = CType(reader.ReadInt32(), AggregationType)
                        If isExportMode Then
                            column = table.Columns.Add(identity, valueColumnType, columnAggregation)
                            modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                        Else
                            column = table.Columns.AddWithKey(identity, valueColumnType, columnAggregation, columnKeyValue)
                        End If

                    Case 23
                        reader.Read_SectionStart()
                        referenceKind = CType(reader.ReadInt32(), ReferencedByColumnType)
                        ' TableIdentityAnyColumn reads one identity key,
                        ' TableIdentityColumnIdentity reads two identity keys, and
                        ' TableClassificationColumnIdentity reads a classification key and then an
                        ' identity key. In export mode each key is translated before it is looked
                        ' up in the cube.
                        Select Case referenceKind
                            Case ReferencedByColumnType.TableIdentityAnyColumn
                                referencedIdentityKeyValue = reader.ReadInt32()
                                If isExportMode Then
                                    referencedIdentityKeyValue = modelCube.TranslateIdentityKey(referencedIdentityKeyValue)
                                End If
                                referencedIdentity = modelCube.Identities(referencedIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, referencedIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddWithKey(identity, referencedIdentity, columnKeyValue)
                                End If

                            Case ReferencedByColumnType.TableIdentityColumnIdentity
                                referencedIdentityKeyValue = reader.ReadInt32()
                                referencedColumnIdentityKeyValue = reader.ReadInt32()
                                If isExportMode Then
                                    referencedIdentityKeyValue = modelCube.TranslateIdentityKey(referencedIdentityKeyValue)
                                    referencedColumnIdentityKeyValue = modelCube.TranslateIdentityKey(referencedColumnIdentityKeyValue)
                                End If
                                referencedIdentity = modelCube.Identities(referencedIdentityKeyValue)
                                referencedColumnIdentity = modelCube.Identities(referencedColumnIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, referencedIdentity, referencedColumnIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddWithKey(identity, referencedIdentity, referencedColumnIdentity, columnKeyValue)
                                End If

                            Case ReferencedByColumnType.TableClassificationColumnIdentity
                                classificationKeyValue = reader.ReadInt32()
                                referencedColumnIdentityKeyValue = reader.ReadInt32()
                                If isExportMode Then
                                    classificationKeyValue = modelCube.TranslateClassificationKey(classificationKeyValue)
                                    referencedColumnIdentityKeyValue = modelCube.TranslateIdentityKey(referencedColumnIdentityKeyValue)
                                End If
                                classification = modelCube.Classifications(classificationKeyValue)
                                referencedColumnIdentity = modelCube.Identities(referencedColumnIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, classification, referencedColumnIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddWithKey(identity, classification, referencedColumnIdentity, columnKeyValue)
                                End If
                        End Select

                    Case Else
                        reader.ReportFormatError("" & columnKind.ToString())
                End Select

                ' After the kind-specific part, each column gets its list type and two counted
                ' lists: member identity keys, then classification keys. Both are translated in
                ' export mode and added by key value.
                If column IsNot Nothing Then
                    column.ListType = columnListType

                    For j = 1 To reader.ReadInt32()
                        memberIdentityKeyValue = reader.ReadInt32()
                        If isExportMode Then
                            memberIdentityKeyValue = modelCube.TranslateIdentityKey(memberIdentityKeyValue)
                        End If
                        column.Identities.AddByKeyValue(memberIdentityKeyValue)
                    Next

                    For j = 1 To reader.ReadInt32()
                        columnClassificationKeyValue = reader.ReadInt32()
                        If isExportMode Then
                            columnClassificationKeyValue = modelCube.TranslateClassificationKey(columnClassificationKeyValue)
                        End If
                        column.Classifications.AddByKeyValue(columnClassificationKeyValue)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads the cells for the rows of one table: a row count, then for each row its key and a
        ''' counted list of cells. Each cell is a column key, a string and a CellStatus.
        ''' </summary>
        Friend Sub LoadCellCollection(reader As StreamSectionReader, isExportMode As Boolean, keepValues As Boolean, keepUnits As Boolean, table As Table, tableKeyValue As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim rowKeyValue As Integer
            Dim row As Row
            Dim value As String
            Dim status As CellStatus
            Dim columnKeyValue As Integer
            Dim modelCube As Cube
            Dim cellCount As Integer

            row = Nothing
            modelCube = m_myModel.Cube

            For i = 1 To reader.ReadInt32()
                rowKeyValue = reader.ReadInt32()
                If isExportMode Then
                    ' In export mode, a row that the cube has not mapped for this table is passed
                    ' over, and its cells' column key, string and status are read and dropped.
                    If Not modelCube.TryGetMappedRow(tableKeyValue, rowKeyValue, row) Then
                        cellCount = reader.ReadInt32()
                        For j = 1 To cellCount
                            reader.ReadInt32()
                            reader.ReadString()
                            reader.ReadInt32()
                        Next
                        Continue For
                    End If
                Else
                    ' Outside export mode, the stream row key indexes table.Rows directly, so the
                    ' rows must already exist under their stream keys.
                    row = table.Rows(rowKeyValue)
                End If

                cellCount = reader.ReadInt32()
                For j = 1 To cellCount
                    columnKeyValue = reader.ReadInt32()
                    If isExportMode Then
                        ' Column keys go through the map that LoadColumnsWithListTypes filled, so
                        ' each cell lands in the column created for that stream key.
                        columnKeyValue = modelCube.TranslateColumnKey(columnKeyValue)
                    End If
                    value = reader.ReadString()
                    status = CType(reader.ReadInt32(), CellStatus)
                    ' Only Available cells get a value. LoadValue receives the reader, so it may
                    ' consume further data, and it is given keepValues and keepUnits; cells with
                    ' other statuses store just the status and the string.
                    If status = CellStatus.Available Then
                        row.Cells.LoadValue(reader, columnKeyValue, isExportMode, keepValues, keepUnits, value)
                    Else
                        row.Cells.SetStatus(columnKeyValue, status, value)
                    End If
                Next
            Next
        End Sub

End Class

End Namespace
