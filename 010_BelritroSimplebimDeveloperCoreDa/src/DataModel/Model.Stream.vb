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
        writer.WriteInt32(RvdmHpN7W1)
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
        writer.WriteDouble(UAWmELLYmt.X)
        writer.WriteDouble(UAWmELLYmt.Y)
        writer.WriteDouble(UAWmELLYmt.Z)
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
        Using section As New StreamSectionWriter(78, writer)
            section.WriteInt32(Kimm6vhmkL.Count)
            For Each nodeMap As KeyValuePair(Of Int32, GeometryNodeToRowMap) In Kimm6vhmkL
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

    ''' <summary>The row group categories Serialize wrote (count, then each category).</summary>
    Private Sub ReadGroupCategoryDefinitions(ByVal reader As StreamSectionReader, ByVal merge As Boolean)
        For i As Integer = 1 To reader.ReadInt32()
            _groupCategories.AddExisting(reader, merge)
        Next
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
