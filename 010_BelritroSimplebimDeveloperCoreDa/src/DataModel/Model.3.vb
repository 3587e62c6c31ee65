Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public NotInheritable Class Model
  Implements IDisposable, ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IComparable(Of Model)

#Region "Fields"

  ''' <summary>
  ''' This counter is shared by all models and holds the highest model index assigned or read so
  ''' far.
  ''' </summary>
  Private Shared s_IndexCounter As Int32
  ''' <summary>
  ''' -1 means no colour has been assigned.
  ''' </summary>
  Private m_ColorIndex As Int32 = -1
  Private m_ReferenceLists As Dictionary(Of Int32, CellValues.ReferenceValueList)
  Private m_SelectedGroupIndex As Int32 = -1
  Private m_TargetReferenceLists As Dictionary(Of Int32, CellValues.ReferenceValueList)
  Private m_IsVisible As Boolean = True
  Private m_SelectedTableIndex As Int32 = -1
  Private m_SelectedRowIndex As Int32 = -1
  Private m_MetadataVector As Belritro.Simplebim.Developer.Core.Math.[Double].Vector3

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Writes depth-first, with each group before its subgroups, so a parent always precedes its
  ''' children in the stream.
  ''' </summary>
  Private Sub WriteRowGroup_(ByVal a_RowGroup_ As RowGroupBase, ByVal b_Writer_ As StreamSectionWriter)
    a_RowGroup_.WriteToStream(b_Writer_)
    For Each item As RowGroupBase In a_RowGroup_.Groups
      Me.WriteRowGroup_(item, b_Writer_)
    Next
  End Sub



  ''' <summary>
  ''' Reads the group categories and the groups of the model from the stream.
  ''' </summary>
  ''' <param name="a_Reader_">The reader.</param>
  ''' <param name="b_Merge_">
  ''' if set to <c>true</c> then the read model
  ''' is not replacing any existing model,
  ''' if <c>false</c> then any existing model will be replaced by the model
  ''' from the stream.
  ''' </param>
  ''' <remarks>
  ''' Level: Cube
  ''' </remarks>
  Friend Sub ReadRowGroupsFromStream(ByVal a_Reader_ As StreamSectionReader, ByVal b_Merge_ As Boolean)

    Dim w_Section_ As Cube.SectionType
    Dim w_ParentIndices_ As Dictionary(Of RowGroupBase, Int32) = Nothing

    'these variables hold the current element index and the elementcount
    Dim w_CurrentElementIndex_, w_ElementCount_ As Int32

    '-----------------------
    '--- READ MODEL GroupCategories  ------
    '-----------------------
    w_Section_ = CType(a_Reader_.ReadByte(), Cube.SectionType)
    ' The section byte must match before a count is read. If it does not match, nothing more of
    ' this section is consumed.
    If w_Section_ = Cube.SectionType.GroupCategories Then
      a_Reader_.LogSection(Cube.SectionType.GroupCategories.ToString())

      'reading the number of group categories
      w_ElementCount_ = a_Reader_.ReadInt32()
      For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
        Me.GroupCategories.ReadFromStream(a_Reader_, b_Merge_)
      Next w_CurrentElementIndex_
    Else
      a_Reader_.ReportUnsupportedVersion(String.Format("", w_Section_.ToString()))
    End If

    '-----------------------
    '--- READ MODEL GROUPS  ------
    '-----------------------
    w_Section_ = CType(a_Reader_.ReadByte(), Cube.SectionType)
    If w_Section_ = Cube.SectionType.Groups Then
      a_Reader_.LogSection(Cube.SectionType.Groups.ToString())
      w_ParentIndices_ = New Dictionary(Of RowGroupBase, Int32)

      'reading the number of groups
      w_ElementCount_ = a_Reader_.ReadInt32()
      For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
        Me.Groups.ReadFromStream(a_Reader_, b_Merge_, w_ParentIndices_)
      Next w_CurrentElementIndex_

      ' Parents are linked only after every group has been read, so a parent stored after its
      ' child in the stream can still be found. A parent index that does not resolve to a group
      ' leaves the child without a parent.
      For Each w_Pair_ As KeyValuePair(Of RowGroupBase, Int32) In w_ParentIndices_
        Dim w_ParentIndex_ As Int32 = Me.Cube.ResolveGroupIndex(w_Pair_.Value)
        Dim w_ParentGroup_ As RowGroupBase = Me.Groups(New Identification.GroupKey(w_ParentIndex_))
        If w_ParentGroup_ IsNot Nothing Then
          w_Pair_.Key.SetParentGroup(w_ParentGroup_)
        End If
      Next
    Else
      a_Reader_.ReportUnsupportedVersion(String.Format("", w_Section_.ToString()))
    End If
  End Sub




  ''' <summary>
  ''' A missing unit is still written as a string, so the reader always finds the field.
  ''' </summary>
  Private Sub WriteModelUnit_(ByVal a_ModelUnit_ As Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase, ByVal b_Writer_ As StreamSectionWriter)
    Select Case True
      Case a_ModelUnit_ Is Nothing
        b_Writer_.WriteString(String.Empty)
      Case TypeOf a_ModelUnit_ Is Belritro.Simplebim.Developer.Core.Units.MonetaryUnit
        b_Writer_.WriteString("" & a_ModelUnit_.Key)
      Case Else
        b_Writer_.WriteString(a_ModelUnit_.Key)
    End Select
  End Sub

#End Region


  ''' <summary>
  ''' Initializes a new instance of the <see cref="Model"/> class.
  ''' </summary>
  ''' <param name="parent">The parent cube.</param>
  ''' <param name="reader">The reader.</param>
  ''' <param name="merge">
  ''' if set to <c>true</c> then the read model
  ''' is not replacing any existing model,
  ''' if <c>false</c> then any existing model will be replaced by the model
  ''' from the stream.
  ''' </param>
  ''' <remarks>
  ''' Level: Model
  ''' </remarks>
  Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal merge As Boolean,
                 ByVal validateReferencesInStream As Boolean,
                 ByVal dropInvalidReferencesInStream As Boolean,
                 ByVal cubeModelLayer As Layers.ICubeModelLayer,
                 ByVal version As String)
    Dim w_MetadataValue_ As String = String.Empty
    Dim w_CurrentElementIndex_ As Int32
    Dim w_ElementCount_ As Int32
    Dim w_Table As Table
    Dim w_TableIndex_ As Int32

    Me._cube = parent
    Me.InitializeModel()

    Me._modelViews = New DataModelView.ModelViewCollection(Me)
    Me._tables = New ModelTableCollection(Me)
    Me._groupCategories = New ModelRowGroupCategoryCollection(Me)
    Me._groups = New ModelRowGroupCollection(Me)
    Me._identities = New Identification.ModelIdentityCollection(Me)
    Me._classifications = New Identification.ModelClassificationCollection(Me)

    'setting dictionaries
    Me.m_ReferenceLists = New Dictionary(Of Int32, CellValues.ReferenceValueList)
    Me.m_TargetReferenceLists = New Dictionary(Of Int32, CellValues.ReferenceValueList)

    Me._modelHelper = New Helpers.ModelHelper(Me)

    'LOAD INITIAL REFERENCES FROM STREAM AND AUTO REMOVE ROWS WITH INVALID REFERENCES
    Me.TrowInvalidRowReferenceExceptions = Not dropInvalidReferencesInStream

    ' Events stay suspended while the collections fill and are resumed only after CompleteReading.
    Me.SuspendEvents(False)

    '-----------------------
    '--- READ MODEL INDEX
    '-----------------------
    Dim w_Index_ As Int32 = reader.ReadInt32()
    ' When merging, the model gets a fresh index from the shared counter, and the stream index is
    ' mapped to it so later references can be redirected. Otherwise the stream index is kept and
    ' the counter is raised to it. For example, if the counter is 4 and a non-merged model has
    ' index 7, the counter becomes 7 and the next merged model gets 8.
    If merge Then
      s_IndexCounter += 1
      Me.RvdmHpN7W1 = s_IndexCounter
      parent.AddModelIndexMapping(w_Index_, Me.RvdmHpN7W1)
    Else
      Me.RvdmHpN7W1 = w_Index_
      If w_Index_ > s_IndexCounter Then
        s_IndexCounter = w_Index_
      End If
    End If

    Me.m_MetadataVector = New Belritro.Simplebim.Developer.Core.Math.[Double].Vector3()

    '-----------------------
    '--- READ MODEL METADATA
    '-----------------------
    Dim w_VersionNumber_ As Byte = reader.ReadByte()
    ' Only metadata format 3 is read. Any other value is reported as unsupported.
    If w_VersionNumber_ = 3 Then
      Me._metadata = New Identification.MetadataCollection(reader, True, version)
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")
      Me.CheckMetadataKey("")

      ' The vector keeps the default created above unless all three comma-separated parts parse.
      ' One failing part logs a warning and discards the whole value.
      If Me.Metadata.TryGetValue("", w_MetadataValue_) Then
        'splitt the string und safe the result to xyz
        Dim w_Parts_ As String() = w_MetadataValue_.Split(","c)
        Dim vX, vY, vZ As Double
        Dim modelWarning As Boolean
        If Not Application.TryGetDoubleFromString(w_Parts_(0), vX) Then
          Log.Warning(String.Format("", w_MetadataValue_))
          modelWarning = True
        End If
        If Not Application.TryGetDoubleFromString(w_Parts_(1), vY) Then
          Log.Warning(String.Format("", w_MetadataValue_))
          modelWarning = True
        End If
        If Not Application.TryGetDoubleFromString(w_Parts_(2), vZ) Then
          Log.Warning(String.Format("", w_MetadataValue_))
          modelWarning = True
        End If
        'set the three dimensional values to local vector class
        If Not modelWarning Then
          Me.m_MetadataVector = New Belritro.Simplebim.Developer.Core.Math.[Double].Vector3(vX, vY, vZ)
        End If
      End If
    Else
      reader.ReportUnsupportedVersion("" & w_VersionNumber_.ToString())
    End If

    '-----------------------
    '--- READ MODEL APPEARANCE
    '-----------------------
    Dim w_ColorIndex_ As Int32 = reader.ReadInt32()
    ' -1 means no colour and is kept as is. Other indices are mapped to the cube's colours when
    ' merging.
    If merge AndAlso w_ColorIndex_ <> -1 Then
      w_ColorIndex_ = Me._cube.ResolveColorIndex(w_ColorIndex_)
    End If
    Me.m_ColorIndex = w_ColorIndex_

    If Me.ReferenceGeometry3D IsNot Nothing Then
      Me.ReferenceGeometry3D.AttachModel(Me)
    End If

    If reader.ReadBoolean() Then
      Me.SetAppearance3DOverride(reader.ReadString())
    End If

    '-----------------------
    '--- READ MODEL TABLES
    '-----------------------
    Dim w_TableTypes_ As Dictionary(Of Integer, TableType) = Me.CreateTableTypeDictionary()

    ' Tables, then columns, then rows, then references must be read in this order, because each
    ' step looks up tables created earlier.
    w_ElementCount_ = reader.ReadInt32()
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      Me.Tables.ReadTableFromStream(reader, merge, w_TableTypes_, version)
    Next w_CurrentElementIndex_

    w_ElementCount_ = reader.ReadInt32()
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      Me.Tables.ReadColumnsFromStream(reader, merge)
    Next w_CurrentElementIndex_

    '-----------------------
    '--- READ MODEL ROWS
    '-----------------------
    w_ElementCount_ = reader.ReadInt32()
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      w_Table = Me.ReadDataTable(reader, merge)
      ' The index passed on is the cube's offset for the table, not the table's own index.
      w_TableIndex_ = parent.GetTableOffset(w_Table.Index)
      Me.Tables.ReadRowsFromStream(reader, merge, w_Table, w_TableIndex_)
    Next w_CurrentElementIndex_

    '-----------------------
    '--- READ MODEL REFERENCES
    '-----------------------
    w_ElementCount_ = reader.ReadInt32()
    ' References are read after all rows of all tables, so a reference can point to a row in any
    ' table of the model.
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      w_Table = Me.ReadDataTable(reader, merge)
      w_TableIndex_ = parent.GetTableOffset(w_Table.Index)
      Me.Tables.ReadReferencesFromStream(reader, merge, validateReferencesInStream, dropInvalidReferencesInStream, w_Table, w_TableIndex_)
    Next w_CurrentElementIndex_

    '-----------------------
    '--- READ CUSTOM MODEL DATA  ------
    '-----------------------
    If cubeModelLayer IsNot Nothing Then
      ' A failing custom layer is logged, and loading continues with the model views.
      Try
        cubeModelLayer.ReadFromCube(Me)
      Catch ex As Exception
        Log.Error("", ex)
      End Try
    End If

    '-----------------------
    '--- READ MODEL MODELVIEWS
    '-----------------------
    w_ElementCount_ = reader.ReadInt32()
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      Me.ModelViews.ReadFromStream(reader, merge)
    Next w_CurrentElementIndex_

    Me.CompleteReading()
    Me.ResumeEvents()
  End Sub




  ''' <summary>
  ''' The stream holds the table index as written. When merging, it is mapped to the cube's index
  ''' before the lookup.
  ''' </summary>
  Private Function ReadDataTable(ByVal a_Reader_ As StreamSectionReader, ByVal b_Merge_ As Boolean) As Table
    Dim w_TableIndex_ As Int32 = a_Reader_.ReadInt32()
    If b_Merge_ Then
      w_TableIndex_ = Me.Cube.ResolveTableIndex(w_TableIndex_)
    End If
    Return Me.Tables(w_TableIndex_)
  End Function


  ''' <summary>
  ''' Maps integer type codes from the stream to the table type used when creating each table.
  ''' </summary>
  Private Function CreateTableTypeDictionary() As Dictionary(Of Integer, TableType)
    Dim r_ As New Dictionary(Of Integer, TableType)
    AddTableType(TableType.MemoryStream, "", r_)
    AddTableType(TableType.MemoryStream, "", r_)
    AddTableType(TableType.MemoryStream, "", r_)
    AddTableType(TableType.MemoryStream, "", r_)
    Return r_
  End Function

End Class
End Namespace
