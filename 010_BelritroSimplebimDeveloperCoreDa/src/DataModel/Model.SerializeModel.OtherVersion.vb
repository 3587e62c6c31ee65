' Writes one model to a section writer in a fixed order: the model key GUID, the row groups in a
' nested section, the reference geometry key, an optional appearance key, then the tables, rows,
' columns, column values and model views. A count is written ahead of each list so that a reader
' can loop over it. For rows and columns, only tables with at least one row or column are counted
' and written. The count must therefore be computed with the same filter that the write loop uses.
Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Data
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Exceptions
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Interfaces
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Math

Namespace DataModel

  Partial Public NotInheritable Class Model

    Friend Sub SerializeModel(ByVal serializationWriter As StreamSectionWriter)

      'Value-Type "ModelKey" (ID) serialisieren
      serializationWriter.WriteGuid(Me.Key.Value)

      'rowgroups serialisieren
      Me.PrepareRowGroups()
      ' Row groups go into their own section, with id 3, after PrepareRowGroups has run. The
      ' nested writer is disposed before anything else is written to the outer writer.
      Dim sw As New StreamSectionWriter(3, serializationWriter)
      Me.Groups.Serialize(sw, True)
      sw.Dispose()

      'ReferenceGeometryKey serialisieren
      If Not Me.ReferenceGeometryKey Is Nothing Then
        serializationWriter.WriteGuid(Me.ReferenceGeometryKey.Value)
      Else
        ' Without a reference geometry, Nothing converts to Guid.Empty, so a GUID is still written
        ' in this slot.
        serializationWriter.WriteGuid(Nothing)
      End If

      If Me.HasAppearance = True Then
        serializationWriter.WriteBoolean(True)
        'Appearance serialisieren
        serializationWriter.WriteString(Me.Appearance3D.Key)
      Else
        serializationWriter.WriteBoolean(False)
      End If

      'Tabellen seriealisieren
      serializationWriter.WriteInt32(Me.Tables.Count)
      Dim tmpTable As Table = Nothing
      For Each tmpTable In Me.Tables
        SerializeTable(tmpTable, serializationWriter)
      Next

      'Tabellen mit Zeilen zählen
      Dim tableCount As Integer = 0
      For Each tmpTable In Me.Tables
        If tmpTable.Rows.Count > 0 Then
          tableCount += 1
        End If
      Next
      serializationWriter.WriteInt32(tableCount)

      'Zeilen serialisieren
      For Each tmpTable In Me.Tables
        If tmpTable.Rows.Count > 0 Then
          SerializeTableRows(tmpTable, serializationWriter)
        End If
      Next

      'Tabellen mit Spalten zählen
      tableCount = 0
      For Each tmpTable In Me.Tables
        If tmpTable.Columns.Count > 0 Then
          tableCount += 1
        End If
      Next
      serializationWriter.WriteInt32(tableCount)

      'Spalten serialisieren
      For Each tmpTable In Me.Tables
        If tmpTable.Columns.Count > 0 Then
          SerializeTableColumns(tmpTable, serializationWriter)
        End If
      Next
      ' The count of tables that have columns is written a second time, ahead of the column
      ' values, and repeats the filter used for the column definitions.
      serializationWriter.WriteInt32(tableCount)

      'Spaltenwerte serialisieren
      For Each tmpTable In Me.Tables
        If tmpTable.Columns.Count > 0 Then
          SerializeTableColumnValues(tmpTable, serializationWriter)
        End If
      Next

      'ModelViews (rekursiv) serialisieren
      serializationWriter.WriteInt32(Me.ModelViews.Count)
      Dim mv1 As ModelView = Nothing
      For Each mv1 In Me.ModelViews
        SerializeModelView(mv1, serializationWriter)
      Next

    End Sub

End Class

End Namespace
