Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Units
Namespace DataModel
''' <summary>
''' Written for part 010: the model writer CubeModelCollection.Save calls (the stream constructor in Model.vb
''' reads what it writes, in the same order; the tables are written by Table's Write* members, which the
''' ModelTableCollection loaders read) and the two load steps of the stream constructor no piece held.
''' </summary>
Partial Public NotInheritable Class Model

    Friend Sub Serialize(ByVal writer As StreamSectionWriter)
        writer.WriteInt32(_keyValue)
        writer.WriteByte(3)
        _metadata.Serialize(writer, True)
        Using section As New StreamSectionWriter(49, writer)
            Settings.Save(section)
        End Using
        Dim units As New List(Of UnitDefinitionBase)
        For Each unit As UnitDefinitionBase In Me.Units
            If unit IsNot Nothing AndAlso Not unit.IsUnitNameUnknown Then units.Add(unit)
        Next
        Using section As New StreamSectionWriter(52, writer)
            section.WriteByte(CByte(units.Count))
            For Each unit As UnitDefinitionBase In units
                section.WriteString(If(TypeOf unit Is MonetaryUnit, "Monetary - " & unit.UnitSymbol, unit.UnitSymbol))
            Next
        End Using
        writer.WriteInt32(If(HasReferenceGeometry3D, _referenceGeometry3DIndex, -1))
        writer.WriteInt32(If(HasReferenceGeometry2D, _reference2DID, -1))
        writer.WriteBoolean(HasAppearance3DOverride)
        If HasAppearance3DOverride Then writer.WriteString(Appearance3DOverride.Key)
        writer.WriteBoolean(HasAppearance2DOverride)
        If HasAppearance2DOverride Then writer.WriteString(Appearance2DOverride.Key)
        writer.WriteDouble(_geometry3DOffset.X)
        writer.WriteDouble(_geometry3DOffset.Y)
        writer.WriteDouble(_geometry3DOffset.Z)
        writer.WriteInt32(Tables.Count)
        For Each table As Table In Tables
            table.WriteTableHeader(writer)
        Next
        writer.WriteInt32(Tables.Count)
        For Each table As Table In Tables
            table.WriteTableColumns(writer)
        Next
        writer.WriteInt32(Tables.Count)
        For Each table As Table In Tables
            table.WriteTableReferenceGeometry3D(writer)
        Next
        writer.WriteInt32(Tables.Count)
        For Each table As Table In Tables
            table.WriteTableReferenceData(writer)
        Next
        writer.WriteInt32(GroupCategories.Count)
        For Each category As RowGroupCategory In GroupCategories
            category.Serialize(writer)
        Next
        writer.WriteInt32(Groups.Count)
        For Each group As RowGroupBase In Groups
            group.Write(writer)
        Next
        Using section As New StreamSectionWriter(78, writer)
            section.WriteInt32(_geometryNodeToRowMaps.Count)
            For Each nodeMap As KeyValuePair(Of Int32, GeometryNodeToRowMap) In _geometryNodeToRowMaps
                section.WriteInt32(nodeMap.Key)
                section.WriteInt32(nodeMap.Value.Count())
                For Each pair As KeyValuePair(Of Int32, Int32) In nodeMap.Value
                    section.WriteInt32(pair.Key)
                    section.WriteInt32(pair.Value)
                Next
            Next
        End Using
        writer.WriteInt32(ModelViews.Count)
        For Each view As DataModelView.ModelView In ModelViews
            view.Serialize(writer)
        Next
    End Sub

    ''' <summary>The row group categories and the row groups Serialize wrote (each a count, then the items).</summary>
    Private Sub ReadGroupCategoryDefinitions(ByVal reader As StreamSectionReader, ByVal merge As Boolean)
        For i As Integer = 1 To reader.ReadInt32()
            _groupCategories.AddExisting(reader, merge)
        Next
        Dim groupsByStreamKey As New Dictionary(Of Integer, RowGroupBase)
        Dim parentKeys As New Dictionary(Of RowGroupBase, Integer)
        Dim rulePositions As New Dictionary(Of RowGroupBase, Long)
        For i As Integer = 1 To reader.ReadInt32()
            ReadRowGroup(reader, merge, groupsByStreamKey, parentKeys, rulePositions)
        Next
        For Each pair As KeyValuePair(Of RowGroupBase, Integer) In parentKeys
            If groupsByStreamKey.ContainsKey(pair.Value) Then pair.Key.ParentGroup = groupsByStreamKey(pair.Value)
        Next
        ' Rules are read once every group is there (a rule may name groups read after its own).
        Dim groupsEnd As Long = reader.CurrentReadPosition
        For Each pair As KeyValuePair(Of RowGroupBase, Long) In rulePositions
            reader.SetCurrentReadPosition(pair.Value)
            If reader.ReadInt64() > 0 Then CType(pair.Key, RuleBasedRowGroup).Rule = Query.ModelRowQueryReader.ReadQuery(reader, Me, merge, groupsByStreamKey)
        Next
        reader.SetCurrentReadPosition(groupsEnd)
    End Sub

    ''' <summary>A row a stream refers to by its table's stream key and its row key (merged rows through the cube's row map).</summary>
    Friend Function ReadRowReference(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal merge As Boolean) As Row
        Dim table As Table = Nothing
        Dim row As Row = Nothing
        If merge Then
            _cube.TryGetRow(tableKeyValue, rowKeyValue, row)
        ElseIf Tables.TryGetTable(_cube.MapTableKey(tableKeyValue), table) Then
            table.TryGetRow(rowKeyValue, row)
        End If
        Return row
    End Function

    ''' <summary>
    ''' One group as RowGroupBase.Write wrote it. A rule-based group's rule section is passed over and its place kept
    ''' (the rule is read when all groups are there). An ungrouped group is made by its parent when needed: it is read
    ''' (its properties need it) but not added.
    ''' </summary>
    Private Sub ReadRowGroup(ByVal reader As StreamSectionReader, ByVal merge As Boolean, ByVal groupsByStreamKey As Dictionary(Of Integer, RowGroupBase), ByVal parentKeys As Dictionary(Of RowGroupBase, Integer), ByVal rulePositions As Dictionary(Of RowGroupBase, Long))
        Dim streamKey As Integer = reader.ReadInt32()
        Dim guid As String = reader.ReadString()
        Dim name As String = reader.ReadString()
        Dim classificationKey As Integer = reader.ReadInt32()
        Dim classification As ClassificationBase = Nothing
        If classificationKey <> -1 Then classification = _cube.Classifications.Item(_cube.TranslateClassificationKey(classificationKey))
        Dim parentKey As Integer = reader.ReadInt32()
        Dim collectRowsFromChildGroups As Boolean = reader.ReadBoolean()
        Dim identities As New IdentityCollection()
        If reader.ReadBoolean() Then
            For j As Integer = 1 To reader.ReadInt32()
                identities.Add(_cube.Identities.Item(_cube.TranslateIdentityKey(reader.ReadInt32())))
            Next
        End If
        reader.ReadByte()
        reader.Validate("RowGroupMetadata")
        Dim metadata As New MetadataCollection(reader, False)
        Dim group As RowGroupBase
        Select Case reader.ReadByte()
            Case 32
                reader.Validate("ManualRowGroup")
                group = Groups.Add(name, RowGroupType.Manual, classification)
                For j As Integer = 1 To reader.ReadInt32()
                    Dim row As Row = ReadRowReference(reader.ReadInt32(), reader.ReadInt32(), merge)
                    If row IsNot Nothing Then CType(group, ManualRowGroup).AddRow(row)
                Next
            Case 34
                reader.Validate("ContainerRowGroup")
                group = Groups.Add(name, RowGroupType.Container, classification)
            Case 60
                group = Groups.Add(name, RowGroupType.RuleBased, classification)
                rulePositions.Add(group, reader.CurrentReadPosition)
                reader.SkipValue()
            Case Else
                reader.SkipValue()
                group = New UngroupedRowGroup(Groups, name, classification)
        End Select
        group.SetIdentity(metadata, guid, identities, collectRowsFromChildGroups)
        If Not TypeOf group Is UngroupedRowGroup Then
            groupsByStreamKey.Add(streamKey, group)
            If parentKey <> -1 Then parentKeys.Add(group, parentKey)
        End If
        If reader.ReadBoolean() Then
            For j As Integer = 1 To reader.ReadInt32()
                group.GroupProperties.Add(New RowGroupPropertyDefinition(reader, merge, _cube))
            Next
        End If
        If reader.ReadBoolean() Then
            For j As Integer = 1 To reader.ReadInt32()
                Dim identity As IdentityBase = _cube.Identities.Item(_cube.TranslateIdentityKey(reader.ReadInt32()))
                Dim definition As RowGroupPropertyDefinition = Nothing
                group.GroupProperties.TryGetPropertyDefinition(identity, definition)
                group.GroupProperties.TrySetValue(identity, CellValueBase.ReadFromStreamSection(reader, definition.DataType, definition.AggregationType, False))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Last load step: the projection reference map (3D actors -> referencing values) starts empty for the
    ''' loaded model; the rows' actors register in the actor maps as they are read.
    ''' </summary>
    Private Sub InitProjected3DProperties()
        _projectionReferenceValues.Clear()
    End Sub

End Class
End Namespace
