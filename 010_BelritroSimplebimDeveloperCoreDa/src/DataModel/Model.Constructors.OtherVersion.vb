' Builds a model for a cube, either empty or by reading one model section from a stream. Both
' paths run Initialize first, so every collection exists before anything is read. The reading
' constructor then consumes the stream in a fixed order: instance ID, metadata, last reference
' value list ID, optional appearance override, table headers, identity links, columns, cell
' values, a layer hook, and row groups. It ends with CompleteLoad. When merging, stored IDs are
' remapped through the cube so they don't collide with IDs already present.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Enums
Imports Belritro.simplebim.Developer.Core.DataCube.Fileformat
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
  ''' <summary>
  ''' A Model holds data for a designated object and creates the containment where metadata and quantitative data can be placed as sets of tables. Models are stored inside a Cube.
  ''' </summary>
Partial Public NotInheritable Class Model
  Implements IDisposable
  Implements ReferenceGeometry.IWithAppearance3D
  Implements IComparable(Of Model)

  Friend Sub New(parent As Cube)
    Call Me.Initialize(parent)
    ' The counter is incremented before the assignment, so the new model takes the counter's new
    ' value.
    m_nextInstanceId += 1
    m_instanceId = m_nextInstanceId
  End Sub

  Friend Sub New(parent As Cube,
    reader As StreamSectionReader, merge As Boolean,
    validateReferencesInStream As Boolean, dropInvalidReferencesInStream As Boolean, cubeModelLayer As ICubeModelLayer)
    Call Me.Initialize(parent)
    Me.IsModified = False

    Dim storedInstanceId As Integer = reader.ReadInt32()
    If merge Then
      m_nextInstanceId += 1
      m_instanceId = m_nextInstanceId
      parent.AddMergedModelInstanceId(storedInstanceId, m_instanceId)
    Else
      ' Without merge, the stored ID is kept and the counter is raised to it. For example, a
      ' stored ID of 12 with the counter at 7 sets the counter to 12, so the next new model gets
      ' 13.
      m_instanceId = storedInstanceId
      If storedInstanceId > m_nextInstanceId Then
        m_nextInstanceId = storedInstanceId
      End If
    End If

    Dim metadataVersion As Byte = reader.ReadByte()
    ' Only metadata version 3 is read. Any other version is reported to the reader as invalid
    ' data.
    If metadataVersion = 3 Then
      m_metadata = New MetadataCollection(reader, True)
    Else
      reader.ReportInvalidData("Unsupported metadata version: " & metadataVersion.ToString())
    End If

    Dim lastRefValId As Integer = reader.ReadInt32()
    If merge Then
      ' A value of -1 marks no stored list ID and is kept as is. Any other ID is remapped when
      ' merging.
      If lastRefValId <> -1 Then
        lastRefValId = m_cube.GetMergedReferenceValueListId(lastRefValId)
      End If
    End If
    m_lastRefValId = lastRefValId

    If reader.ReadBoolean() Then
      Me.SetAppearance3DOverride(reader.ReadString())
    End If

    Dim tableTypes As Dictionary(Of Integer, TableType) = CreateTableTypeDictionary()

    Dim tableCount As Integer = reader.ReadInt32()
    ' Each pass reads its own table count. Headers must be loaded before columns and cell values,
    ' which locate their tables through LoadTable.
    For tableIndex = 1 To tableCount
      Me.Tables.LoadTableHeader(reader, merge, tableTypes)
    Next

    tableCount = reader.ReadInt32()
    For tableIndex = 1 To tableCount
      Me.Tables.LoadIdentityLinks(reader, merge)
    Next

    Dim t As Table
    Dim cubeTableIndex As Integer

    tableCount = reader.ReadInt32()
    For tableIndex = 1 To tableCount
      t = LoadTable(reader, merge)
      cubeTableIndex = parent.GetTableIndex(t.Id)
      Me.Tables.LoadColumns(reader, merge, t, cubeTableIndex)
    Next

    tableCount = reader.ReadInt32()
    For tableIndex = 1 To tableCount
      t = LoadTable(reader, merge)
      cubeTableIndex = parent.GetTableIndex(t.Id)
      Me.Tables.LoadCellValues(reader, merge, validateReferencesInStream, dropInvalidReferencesInStream, t, cubeTableIndex)
    Next

    If cubeModelLayer IsNot Nothing Then
      ' A failing layer is logged and the load continues.
      Try
        cubeModelLayer.PostCreateModelTables(Me)
      Catch ex As Exception
        Log.Exception(Resources.EventLayerException, ex)
      End Try
    End If

    Dim rowGroupCount As Integer = reader.ReadInt32()
    For rowGroupIndex = 1 To rowGroupCount
      Me.RowGroups.LoadRowGroup(reader, merge)
    Next

    Me.CompleteLoad()
  End Sub

  Private Function LoadTable(reader As StreamSectionReader, merge As Boolean) As Table
    ' Reads a table ID, remaps it through the cube when merging, and returns the model's table
    ' with that ID.
    Dim tableId As Integer = reader.ReadInt32()
    If merge Then
      tableId = Me.Cube.GetMergedTableId(tableId)
    End If
    Return Me.Tables.GetTable(tableId)
  End Function

  Private Sub Initialize(parent As Cube)
    m_cube = parent
    m_tables = New ModelTableCollection(Me)
    m_identities = New ModelIdentityCollection(Me)
    m_classifications = New ModelClassificationCollection(Me)
    m_rowgroups = New ModelRowGroupCollection(Me)
    m_rowgroupcategories = New ModelRowGroupCategoryCollection(Me)
    m_lastReferencedValues = New Dictionary(Of Integer, ReferenceValueList)
    m_geometryHelper = New ModelHelper(Me)
    m_metadata = New MetadataCollection()
    m_Views = New ModelViewCollection(Me)
  End Sub

End Class

End Namespace
