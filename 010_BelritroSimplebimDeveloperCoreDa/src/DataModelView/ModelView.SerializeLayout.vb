' Writes a model view into a sectioned stream: the view-type and instance GUIDs first, then one
' section numbered 24 that holds nested subsections. The subsections carry metadata, settings, the
' table views, view-level and per-table appearances, per-row 3D and 2D overrides and appearances,
' and group colors. Each subsection writer is created on the view writer and closed before the
' next one opens. Per-row data is first gathered into dictionaries keyed by table KeyValue,
' because each count must be written before its entries. Subsections 28, 66, 74, 75 and 45 are
' written only when they have entries.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView
    Partial Public MustInherit Class ModelView

        Friend Sub Serialize(stream As StreamSectionWriter)
            Dim tv As TableView
            Dim row As RowView
            Dim count As Integer
            Dim viewWriter As StreamSectionWriter
            Dim writer As StreamSectionWriter
            Dim overrideRows As Dictionary(Of Integer, List(Of Integer))
            Dim appearanceRows As Dictionary(Of Integer, List(Of Integer))

            ' Both GUIDs go to the outer stream, ahead of and outside section 24.
            stream.WriteGuid(fViewTypeGuid)
            stream.WriteGuid(Me.InstanceGuid)

            ' Every later subsection nests inside this writer, which is closed only at the very
            ' end, after the trailing zero byte.
            viewWriter = New StreamSectionWriter(24, stream)

            writer = New StreamSectionWriter(3, viewWriter)
            Me.Metadata.Write(writer, True)
            writer.Close()

            ' Settings is placed in special data chunk
            writer = New StreamSectionWriter(49, viewWriter)
            Me.Settings.Serialize(writer)
            writer.Close()

            writer = New StreamSectionWriter(25, viewWriter)
            ' The table count comes first, then each TableView writes itself in fTables order.
            writer.WriteInt32(fTables.Count)
            For Each tv In fTables
                tv.Serialize(writer)
            Next
            writer.Close()

            ' This section stays open across both appearance loops below, so it holds the view
            ' appearance plus the per-table 3D and 2D appearance lists.
            writer = New StreamSectionWriter(26, viewWriter)
            fAppearance.Serialize(writer)

            ' Counting pass before writing, since the count precedes the entries; the test here
            ' must match the one in the writing loop. For example, tables A (non-empty), B (empty)
            ' and C (non-empty) give a count of 2, then A and C are written.
            count = 0
            For Each tv In fTables
                If Not tv.Appearance3D.IsEmpty Then
                    count += 1
                End If
            Next
            writer.WriteInt32(count)
            If count > 0 Then
                For Each tv In fTables
                    If Not tv.Appearance3D.IsEmpty Then
                        tv.SerializeAppearance3D(writer)
                    End If
                Next
            End If

            ' Same two-pass scheme for the 2D appearances, in the same section.
            count = 0
            For Each tv In fTables
                If Not tv.Appearance2D.IsEmpty Then
                    count += 1
                End If
            Next
            writer.WriteInt32(count)
            If count > 0 Then
                For Each tv In fTables
                    If Not tv.Appearance2D.IsEmpty Then
                        tv.SerializeAppearance2D(writer)
                    End If
                Next
            End If
            writer.Close()

            ' Both maps go from table KeyValue to row indexes. Add throws on a duplicate key, so
            ' two tables in fTables sharing a KeyValue would fail at the line below.
            overrideRows = New Dictionary(Of Integer, List(Of Integer))
            appearanceRows = New Dictionary(Of Integer, List(Of Integer))

            For Each tv In fTables

                If tv.HasAppearance3DOverride Then
                    ' A table with its own override gets an entry even when none of its rows do,
                    ' so its row list can be empty.
                    overrideRows.Add(tv.KeyValue, New List(Of Integer))
                End If

                ' Only in-scope rows are collected. The stored row.Index is later used to fetch
                ' the row again through tv.InScopeRows.
                For Each row In tv.InScopeRows

                    If row.HasAppearance3DOverride Then
                        ' The table may already have an entry from its own override or an earlier
                        ' row, so this check avoids a duplicate Add.
                        If Not overrideRows.ContainsKey(tv.KeyValue) Then
                            overrideRows.Add(tv.KeyValue, New List(Of Integer))
                        End If
                        overrideRows(tv.KeyValue).Add(row.Index)
                    End If

                    If row.HasAppearance3D Then
                        If Not appearanceRows.ContainsKey(tv.KeyValue) Then
                            appearanceRows.Add(tv.KeyValue, New List(Of Integer))
                        End If
                        appearanceRows(tv.KeyValue).Add(row.Index)
                    End If

                Next

            Next

            If overrideRows.Count > 0 Then

                writer = New StreamSectionWriter(28, viewWriter)
                writer.WriteInt32(overrideRows.Count)

                For Each entry In overrideRows

                    ' The table is fetched again through InScopeTables using the dictionary key.
                    tv = Me.InScopeTables(entry.Key)
                    'Write tableid
                    writer.WriteInt32(tv.KeyValue)

                    ' When only rows carry overrides, an Int32 of -1 is written where the table's
                    ' override key string would go.
                    If tv.HasAppearance3DOverride Then
                        writer.WriteString(tv.Appearance3DOverride.Key)
                    Else
                        writer.WriteInt32(-1)
                    End If

                    'Write number of items
                    writer.WriteInt32(entry.Value.Count)

                    ' Each row entry is its index followed by its override key. For example, table
                    ' 7 with its own key and overridden rows 3 and 5 writes 7, key, 2, 3, key of
                    ' row 3, 5, key of row 5.
                    For Each rowIndex As Integer In entry.Value
                        row = tv.InScopeRows(rowIndex)
                        writer.WriteInt32(rowIndex)
                        writer.WriteString(row.Appearance3DOverride.Key)
                    Next

                Next

                writer.Close()
            End If

            If appearanceRows.Count > 0 Then

                ' Unlike section 28, this section writes each row's full Appearance3D after the
                ' index instead of a key.
                writer = New StreamSectionWriter(66, viewWriter)
                writer.WriteInt32(appearanceRows.Count)

                For Each entry In appearanceRows

                    tv = Me.InScopeTables(entry.Key)
                    'Write tableid
                    writer.WriteInt32(tv.KeyValue)
                    'Write number of items
                    writer.WriteInt32(entry.Value.Count)

                    For Each rowIndex As Integer In entry.Value
                        row = tv.InScopeRows(rowIndex)
                        writer.WriteInt32(rowIndex)
                        row.Appearance3D.Serialize(writer)
                    Next

                Next

                writer.Close()
            End If

            ' The maps are refilled for the 2D pass, which repeats the 3D layout in sections 74
            ' and 75.
            overrideRows = New Dictionary(Of Integer, List(Of Integer))
            appearanceRows = New Dictionary(Of Integer, List(Of Integer))

            For Each tv In fTables

                If tv.HasAppearance2DOverride Then
                    overrideRows.Add(tv.KeyValue, New List(Of Integer))
                End If

                For Each row In tv.InScopeRows

                    If row.HasAppearance2DOverride Then
                        If Not overrideRows.ContainsKey(tv.KeyValue) Then
                            overrideRows.Add(tv.KeyValue, New List(Of Integer))
                        End If
                        overrideRows(tv.KeyValue).Add(row.Index)
                    End If

                    If row.HasAppearance2D Then
                        If Not appearanceRows.ContainsKey(tv.KeyValue) Then
                            appearanceRows.Add(tv.KeyValue, New List(Of Integer))
                        End If
                        appearanceRows(tv.KeyValue).Add(row.Index)
                    End If

                Next

            Next

            If overrideRows.Count > 0 Then

                ' The layout matches section 28: table id, the table key or -1, the row count,
                ' then index and key pairs.
                writer = New StreamSectionWriter(74, viewWriter)
                writer.WriteInt32(overrideRows.Count)

                For Each entry In overrideRows

                    tv = Me.InScopeTables(entry.Key)
                    'Write tableid
                    writer.WriteInt32(tv.KeyValue)

                    If tv.HasAppearance2DOverride Then
                        writer.WriteString(tv.Appearance2DOverride.Key)
                    Else
                        writer.WriteInt32(-1)
                    End If

                    'Write number of items
                    writer.WriteInt32(entry.Value.Count)

                    For Each rowIndex As Integer In entry.Value
                        row = tv.InScopeRows(rowIndex)
                        writer.WriteInt32(rowIndex)
                        writer.WriteString(row.Appearance2DOverride.Key)
                    Next

                Next

                writer.Close()
            End If

            If appearanceRows.Count > 0 Then

                ' The layout matches section 66, with each row's Appearance2D written after its
                ' index.
                writer = New StreamSectionWriter(75, viewWriter)
                writer.WriteInt32(appearanceRows.Count)

                For Each entry In appearanceRows

                    tv = Me.InScopeTables(entry.Key)
                    'Write tableid
                    writer.WriteInt32(tv.KeyValue)
                    'Write number of items
                    writer.WriteInt32(entry.Value.Count)

                    For Each rowIndex As Integer In entry.Value
                        row = tv.InScopeRows(rowIndex)
                        writer.WriteInt32(rowIndex)
                        row.Appearance2D.Serialize(writer)
                    Next

                Next

                writer.Close()
            End If

            ' Each group is written as its instance id followed by its assigned display color.
            If Me.InScopeGroups.Count > 0 Then

                writer = New StreamSectionWriter(45, viewWriter)
                'Write number of items
                writer.WriteInt32(Me.InScopeGroups.Count)

                For Each g As RowViewGroup In Me.InScopeGroups
                    writer.WriteInt32(g.InstanceID)
                    writer.WriteColor(g.AssignedDisplayColor)
                Next

                writer.Close()
            End If

            ' A single zero byte follows the last subsection, before the view section is closed.
            viewWriter.WriteByte(0)
            viewWriter.Close()

        End Sub

    End Class
End Namespace
