' Written for the build from its reader, ModelViewCollection.Load (ModelViewCollection.PerViewLoad.vb), which reads a
' model view as this writes it: type and instance GUID, the ModelView section tag and name, then the
' filtered-in defaults, classifications and 3D appearance overrides sections, each tag followed by its
' name, and a 0 tag at the end. The table-level parts are TableView's own writers (WriteTableView,
' WriteColumnClassifications, WriteRowClassifications) and TableViewClassificationCollection.WriteStream.
' ModelView.SerializeLayout.vb's Serialize writes another version's layout that nothing reads.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView

    Partial Public MustInherit Class ModelView

        Friend Sub Serialize(ByVal writer As StreamSectionWriter)
            Dim overrideRows As List(Of RowView)

            writer.WriteString(TypeGuid.ToString())
            writer.WriteString(InstanceGuid.ToString())
            writer.WriteByte(Cube.SectionType.ModelView)
            writer.WriteString(String.Empty)

            StartSection(writer, Cube.SectionType.FilteredInDefaults)
            writer.WriteInt32(FilteredInTables.Count)
            For Each table As TableView In FilteredInTables
                table.WriteTableView(writer)
            Next

            StartSection(writer, Cube.SectionType.Classifications)
            TableClassifications.WriteStream(writer)
            writer.WriteInt32(InScopeTables.Count)
            For Each table As TableView In InScopeTables
                table.WriteColumnClassifications(writer)
            Next
            writer.WriteInt32(InScopeTables.Count)
            For Each table As TableView In InScopeTables
                table.WriteRowClassifications(writer)
            Next

            ' Only tables with an override of their own or on one of their rows are written.
            StartSection(writer, Cube.SectionType.Appearance3DOverrides)
            Dim tables As New List(Of TableView)
            For Each table As TableView In InScopeTables
                If table.HasAppearance3DOverride OrElse table.InScopeRows.Any(Function(row) row.HasAppearance3DOverride) Then
                    tables.Add(table)
                End If
            Next
            writer.WriteInt32(tables.Count)
            For Each table As TableView In tables
                writer.WriteInt32(table.KeyValue)
                writer.WriteString(If(table.HasAppearance3DOverride, table.Appearance3DOverride.Key, String.Empty))
                overrideRows = table.InScopeRows.Where(Function(row) row.HasAppearance3DOverride).ToList()
                writer.WriteInt32(overrideRows.Count)
                For Each row As RowView In overrideRows
                    writer.WriteInt32(row.KeyValue)
                    writer.WriteString(row.Appearance3DOverride.Key)
                Next
            Next

            ' The 0 tag ends the model view's sections.
            writer.WriteByte(0)
        End Sub

        Private Shared Sub StartSection(ByVal writer As StreamSectionWriter, ByVal section As Cube.SectionType)
            writer.WriteByte(section)
            writer.WriteString(section.ToString())
        End Sub

        ''' <summary>
        ''' Drops the table, column and row classifications of the view (before a stream's are read).
        ''' </summary>
        Friend Sub ClearClassifications()
            _tableClassifications = New TableViewClassificationCollection(Me)
            For Each table As TableView In InScopeTables
                table.ResetClassifications()
            Next
        End Sub

    End Class

End Namespace
