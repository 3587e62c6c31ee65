' Serializes a whole Model into a sectioned stream in a fixed order that a reader must follow
' token by token. A temporary "Column list types" settings entry is built from the tables'
' columns, written out with the settings, and then removed. After that come the model key,
' metadata, settings and units sections, the reference-geometry keys, the appearance overrides and
' the 3D offset. Then follow the table definitions, columns, rows and cells, the group categories,
' the groups, the geometry-node-to-row maps and the model views. Each collection's count is
' written immediately before its items.
#Region "Imports"

Imports System.Drawing
Imports System.Linq
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel

    Partial Public NotInheritable Class Model

        Implements IDisposable
        Implements IComparable(Of Model)
        Implements IWithAppearance3D
        Implements IWithAppearance2D

        ''' <summary>
        ''' Each entry pairs an Int32 key with a map of Int32 pairs; the whole dictionary is written
        ''' to section 78 at the end of WriteContents.
        ''' </summary>
        Private _geometryNodeToRowMaps As Dictionary(Of Int32, GeometryNodeToRowMap)

        ''' <summary>
        ''' Written as three consecutive double tokens, X then Y then Z, after the appearance
        ''' override flags.
        ''' </summary>
        Private _geometry3DOffset As Math.[Double].Vector3

        ''' <summary>
        ''' _geometryNodeToRowMaps must be non-null here because its Count is read without a check.
        ''' </summary>
        Friend Sub WriteContents(ByVal writer As StreamSectionWriter)

            Dim section As StreamSectionWriter
            Dim tableCount As Int32
            Dim listTypeSettings As StandaloneSettings

            ' Gets one node per table Id, holding values keyed by column Id with the list type as
            ' an integer; for example, table 5 with a listed column 12 yields node "5" with key
            ' "12".
            listTypeSettings = New StandaloneSettings("Table row groups")

            ' Added before Settings.Serialize so that section 49 includes it, and removed right
            ' after so that the in-memory settings are left as they were.
            Me.Settings.Add("Column list types", listTypeSettings)

            For Each modelTable As Table In Me.Tables

                Dim listTypes As Dictionary(Of Int32, ListType)
                listTypes = New Dictionary(Of Int32, ListType)

                For Each column As ColumnBase In modelTable.Columns

                    ' Columns with ListType.None are skipped, and a table with no listed columns
                    ' gets no node at all (see the Count check below).
                    If column.ListType <> ListType.None Then

                        listTypes.Add(column.Id, column.ListType)

                    End If

                Next

                If listTypes.Count > 0 Then

                    Dim tableNode As SettingsNode
                    tableNode = DirectCast(listTypeSettings.AddNode(modelTable.Id.ToString()), SettingsNode)

                    For Each listTypeEntry As KeyValuePair(Of Int32, ListType) In listTypes

                        tableNode.SetValue(listTypeEntry.Key.ToString(), CInt(listTypeEntry.Value))

                    Next

                End If

            Next

            ' The model key goes straight onto the parent writer, ahead of every section.
            writer.WriteToken(Me.Key.Value)

            ' Each section writer wraps the parent writer under a numeric id and is closed before
            ' anything else is written to the parent.
            section = New StreamSectionWriter(3, writer)

            Me.Metadata.Serialize(section, True)

            section.Close()

            section = New StreamSectionWriter(49, writer)

            Me.Settings.Serialize(section)

            section.Close()

            Me.Settings.Remove("Column list types")

            section = New StreamSectionWriter(52, writer)

            ' A version number and then seventeen unit entries follow, in a fixed order that the
            ' reader has to match.
            section.WriteVersion(17)

            uQxcpkmKqv(Me.Units.Length, section)
            uQxcpkmKqv(Me.Units.Area, section)
            uQxcpkmKqv(Me.Units.Volume, section)
            uQxcpkmKqv(Me.Units.Angle, section)
            uQxcpkmKqv(Me.Units.Mass, section)
            uQxcpkmKqv(Me.Units.Time, section)
            uQxcpkmKqv(Me.Units.Temperature, section)
            uQxcpkmKqv(Me.Units.Force, section)
            uQxcpkmKqv(Me.Units.Pressure, section)
            uQxcpkmKqv(Me.Units.Density, section)
            uQxcpkmKqv(Me.Units.Energy, section)
            uQxcpkmKqv(Me.Units.Power, section)
            uQxcpkmKqv(Me.Units.Speed, section)
            uQxcpkmKqv(Me.Units.Frequency, section)
            uQxcpkmKqv(Me.Units.Currency, section)
            uQxcpkmKqv(Me.Units.ThermalConductivity, section)
            uQxcpkmKqv(Me.Units.ThermalTransmittance, section)

            section.Close()

            ' -1 stands in the stream for an absent reference geometry.
            If Me.ReferenceGeometry3D IsNot Nothing Then

                writer.WriteToken(Me.ReferenceGeometry3D.Key.Value)

            Else

                writer.WriteToken(-1)

            End If

            If Me.ReferenceGeometry2D IsNot Nothing Then

                writer.WriteToken(Me.ReferenceGeometry2D.Key.Value)

            Else

                writer.WriteToken(-1)

            End If

            ' The override key is written only after a True flag, so the reader must read a key
            ' only when the flag is True.
            If Me.HasAppearance3DOverride Then

                writer.WriteToken(True)

                writer.WriteToken(Me.Appearance3DOverride.Key)

            Else

                writer.WriteToken(False)

            End If

            If Me.HasAppearance2DOverride Then

                writer.WriteToken(True)

                writer.WriteToken(Me.Appearance2DOverride.Key)

            Else

                writer.WriteToken(False)

            End If

            writer.WriteToken(_geometry3DOffset.X)

            writer.WriteToken(_geometry3DOffset.Y)

            writer.WriteToken(_geometry3DOffset.Z)

            ' Definitions are written for every table, including tables with no columns or rows.
            writer.WriteToken(Me.Tables.Count)

            For Each modelTable As Table In Me.Tables

                modelTable.SerializeDefinition(writer)

            Next

            ' Counts only tables that have columns, so the count matches the column blocks that
            ' follow; for example, 4 tables with one empty gives 3 and then three blocks.
            tableCount = 0

            For Each modelTable As Table In Me.Tables

                If modelTable.Columns.Count > 0 Then

                    tableCount = tableCount + 1

                End If

            Next

            writer.WriteToken(tableCount)

            For Each modelTable As Table In Me.Tables

                If modelTable.Columns.Count > 0 Then

                    modelTable.SerializeColumns(writer)

                End If

            Next

            tableCount = 0

            For Each modelTable As Table In Me.Tables

                If modelTable.Rows.Count > 0 Then

                    tableCount = tableCount + 1

                End If

            Next

            writer.WriteToken(tableCount)

            For Each modelTable As Table In Me.Tables

                If modelTable.Rows.Count > 0 Then

                    modelTable.SerializeRows(writer)

                End If

            Next

            ' Reuses the row-pass count, because cells are written for exactly the same tables
            ' that have rows.
            writer.WriteToken(tableCount)

            For Each modelTable As Table In Me.Tables

                If modelTable.Rows.Count > 0 Then

                    modelTable.SerializeCells(writer)

                End If

            Next

            section = New StreamSectionWriter(30, writer)

            section.WriteToken(Me.GroupCategories.Count)

            For Each category As RowGroupCategory In Me.GroupCategories

                category.Serialize(section)

            Next

            section.Close()

            section = New StreamSectionWriter(31, writer)

            section.WriteToken(Me.Groups.Count)

            ' Each group is handed to eTpcXlmVts together with the section, in AllGroups order.
            For Each rowGroup As RowGroupBase In Me.Groups.AllGroups

                eTpcXlmVts(rowGroup, section)

            Next

            section.Close()

            section = New StreamSectionWriter(78, writer)

            section.WriteToken(_geometryNodeToRowMaps.Count)

            ' For each map, the key and every pair are written as raw Int32 values, while the pair
            ' count goes through WriteToken.
            For Each nodeMap As KeyValuePair(Of Int32, GeometryNodeToRowMap) In _geometryNodeToRowMaps

                section.Writer.Write(nodeMap.Key)

                section.WriteToken(nodeMap.Value.Count())

                For Each rowEntry As KeyValuePair(Of Int32, Int32) In nodeMap.Value

                    section.Writer.Write(rowEntry.Key)

                    section.Writer.Write(rowEntry.Value)

                Next

            Next

            section.Close()

            ' Model views come last and are written directly on the parent writer, outside any
            ' section.
            writer.WriteToken(Me.ModelViews.Count)

            For Each view As ModelView In Me.ModelViews

                view.Serialize(writer)

            Next

        End Sub

    End Class

End Namespace
