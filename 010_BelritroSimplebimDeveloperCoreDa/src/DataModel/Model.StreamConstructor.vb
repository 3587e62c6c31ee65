' Builds a Model by reading one serialized model section from a StreamSectionReader, in a fixed
' order: key index, versioned metadata, colour and 3D appearance, table definitions, columns,
' rows, references, optional layer data, then model views. Throughout, the merge flag decides
' whether indices from the stream are kept as they are or remapped through the parent Cube, so
' that a merged model does not clash with models already loaded. Events stay suspended for the
' whole read and resume only after CompleteReading. ReadDataTable and CreateTableTypeDictionary
' are helpers for the constructor's loops.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public NotInheritable Class Model
  Implements IDisposable, ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IComparable(Of Model)

#Region "Fields"

  ''' <summary>
  ''' Shared by every Model instance: it holds the highest model key handed out or read so far, so
  ''' that keys given out during a merge stay above existing ones.
  ''' </summary>
  Private Shared s_IndexCounter As Int32
  ''' <summary>
  ''' A value of -1 means no colour index, and it is kept unchanged when merging.
  ''' </summary>
  Private m_ColorIndex As Int32 = -1
  Private m_ReferenceLists As Dictionary(Of Int32, CellValues.ReferenceValueList)
  Private m_SelectedGroupIndex As Int32 = -1
  Private m_TargetReferenceLists As Dictionary(Of Int32, CellValues.ReferenceValueList)
  Private m_IsVisible As Boolean = True
  Private m_SelectedTableIndex As Int32 = -1
  Private m_SelectedRowIndex As Int32 = -1
  ''' <summary>
  ''' Stays a default Vector3 unless all three metadata coordinates parse.
  ''' </summary>
  Private m_MetadataVector As Belritro.Simplebim.Developer.Core.Math.[Double].Vector3

#End Region

#Region "Serialization"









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
    ' The element counter and count below are reused for each section loop of the stream.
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

    ' Events stay suspended until ResumeEvents at the end of the constructor, so nothing reacts to
    ' a half-built model.
    Me.SuspendEvents(False)

    '-----------------------
    '--- READ MODEL INDEX
    '-----------------------
    Dim w_Index_ As Int32 = reader.ReadInt32()
    ' On merge the model gets a fresh key and the cube records stream index to key; for example,
    ' with the counter at 5 and stream index 2, the key becomes 6 and the mapping is 2→6. Without
    ' merge the stream index is kept and the counter is raised to it, so a model read later with
    ' merge gets a higher key.
    If merge Then
      s_IndexCounter += 1
      Me._keyValue = s_IndexCounter
      parent.AddModelIndexMapping(w_Index_, Me._keyValue)
    Else
      Me._keyValue = w_Index_
      If w_Index_ > s_IndexCounter Then
        s_IndexCounter = w_Index_
      End If
    End If

    Me.m_MetadataVector = New Belritro.Simplebim.Developer.Core.Math.[Double].Vector3()

    '-----------------------
    '--- READ MODEL METADATA
    '-----------------------
    Dim w_VersionNumber_ As Byte = reader.ReadByte()
    ' Only metadata version 3 is read here; any other byte goes to ReportUnsupportedVersion, and
    ' the metadata collection and vector are then left unread.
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

      If Me.Metadata.TryGetValue("", w_MetadataValue_) Then
        'splitt the string und safe the result to xyz
        Dim w_Parts_ As String() = w_MetadataValue_.Split(","c)
        Dim vX, vY, vZ As Double
        Dim modelWarning As Boolean
        If Not Application.TryGetDoubleFromString(w_Parts_(0), vX) Then
          Log.Warning(String.Format("", w_MetadataValue_))
          modelWarning = True
        End If
        If w_Parts_.Length < 2 OrElse Not Application.TryGetDoubleFromString(w_Parts_(1), vY) Then
          Log.Warning(String.Format("", w_MetadataValue_))
          modelWarning = True
        End If
        If w_Parts_.Length < 3 OrElse Not Application.TryGetDoubleFromString(w_Parts_(2), vZ) Then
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
    ' Colour indices are remapped through the cube only when merging, and -1 passes through as no
    ' colour.
    If merge AndAlso w_ColorIndex_ <> -1 Then
      w_ColorIndex_ = Me._cube.ResolveColorIndex(w_ColorIndex_)
    End If
    Me.m_ColorIndex = w_ColorIndex_

    If Me.ReferenceGeometry3D IsNot Nothing Then
      Me.ReferenceGeometry3D.AttachModel(Me)
    End If

    ' A boolean flag comes before the optional override string, so the string is read only when
    ' the flag is set.
    If reader.ReadBoolean() Then
      Me.SetAppearance3DOverride(reader.ReadString())
    End If

    '-----------------------
    '--- READ MODEL TABLES
    '-----------------------
    Dim w_TableTypes_ As Dictionary(Of Integer, TableType) = Me.CreateTableTypeDictionary()

    w_ElementCount_ = reader.ReadInt32()
    ' The loop bounds are inclusive from 1, so a count of zero or less reads nothing.
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      Me.Tables.ReadTableFromStream(reader, merge, w_TableTypes_, version)
    Next w_CurrentElementIndex_

    ' Columns are read after every table definition, and rows after every column, because each
    ' later pass looks up tables created by the earlier ones.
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
      w_TableIndex_ = parent.GetTableOffset(w_Table.Index)
      Me.Tables.ReadRowsFromStream(reader, merge, w_Table, w_TableIndex_)
    Next w_CurrentElementIndex_

    '-----------------------
    '--- READ MODEL REFERENCES
    '-----------------------
    w_ElementCount_ = reader.ReadInt32()
    ' References are read only after every table's rows exist, so that validateReferencesInStream
    ' and dropInvalidReferencesInStream have all rows to check against.
    For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
      w_Table = Me.ReadDataTable(reader, merge)
      w_TableIndex_ = parent.GetTableOffset(w_Table.Index)
      Me.Tables.ReadReferencesFromStream(reader, merge, validateReferencesInStream, dropInvalidReferencesInStream, w_Table, w_TableIndex_)
    Next w_CurrentElementIndex_

    '-----------------------
    '--- READ CUSTOM MODEL DATA  ------
    '-----------------------
    If cubeModelLayer IsNot Nothing Then
      ' Failures in the custom layer are logged and swallowed, so reading goes on with the model
      ' views.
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

    ' CompleteReading runs before events resume, so listeners see the finished model.
    Me.CompleteReading()
    Me.ResumeEvents()
  End Sub




  ''' <summary>
  ''' Reads a table index from the stream; when merging, it maps that index through the cube to the
  ''' index used after the merge, then returns that table from this model's collection.
  ''' </summary>
  Private Function ReadDataTable(ByVal a_Reader_ As StreamSectionReader, ByVal b_Merge_ As Boolean) As Table
    Dim w_TableIndex_ As Int32 = a_Reader_.ReadInt32()
    If b_Merge_ Then
      w_TableIndex_ = Me.Cube.ResolveTableIndex(w_TableIndex_)
    End If
    Return Me.Tables(w_TableIndex_)
  End Function


  ''' <summary>
  ''' Builds the integer-to-TableType map that the constructor passes to each ReadTableFromStream
  ''' call.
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
