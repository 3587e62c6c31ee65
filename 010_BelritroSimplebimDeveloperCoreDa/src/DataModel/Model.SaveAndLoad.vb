Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IComparable(Of Model)

#Region "Methods"

    ''' <summary>
    ''' Writes the layer, then the category, row group and model view sections, then a zero byte
    ''' that ends the model section. Section order and field order must match what _load expects.
    ''' </summary>
    Friend Sub _save(outerstream As StreamSectionWriter)

        ' Create model stream section
        ' Models are saved with all their RowGroups

        ' Define working variables
        Dim _stream As StreamSectionWriter
        Dim _modelViews As List(Of ModelView)

        ' Start model section ---------------------------------------------------------------------------------

        ' Model layer
        Call outerstream.Write(_keyValue)

#Region "Groups and ModelViews"

        ' Start row group category collection
        _stream = New StreamSectionWriter(Cube.StreamSectionByte.Model_RowGroupCategoryCollection, outerstream)

        ' Write category count
        Call _stream.Write(GroupCategories.Count)

        ' Write row group categories
        For Each _category As RowGroupCategory In GroupCategories

            ' Write categories
            Call _category._save(_stream)

        Next

        ' Write end section for category collection
        Call _stream.CloseAndFlush()

        ' Start row group collection
        _stream = New StreamSectionWriter(Cube.StreamSectionByte.Model_RowGroupCollection, outerstream)

        ' Write row group count
        Call _stream.Write(Groups.Count)

        ' Write row groups ---------------------------------------------------------------------------------

        ' Write row groups
        For Each _rowGroup As RowGroupBase In Groups.RootGroups
            ' Groups are written depth-first with each parent before its subgroups. The loader
            ' reads exactly RowGroups.Count records, so every group must be reachable from
            ' RootGroups.
            Call _saveRowGroups(_rowGroup, _stream)
        Next

        ' Write end section for row group collection
        Call _stream.CloseAndFlush()

        ' ------------------------------------------------------------------------------------------------------------------------

        ' Write ModelView collection (current log)
        _stream = New StreamSectionWriter(Cube.StreamSectionByte.Model_ModelViewCollection, outerstream)

        ' Get model views that have row groups
        _modelViews = New List(Of ModelView)

        ' Views without row groups are left out entirely, and their filters are dropped with them.
        ' The count written below is taken after this filter so it matches the records that
        ' follow.
        For Each _modelView As ModelView In ModelViews
            If _modelView.RowGroups.Count > 0 Then
                _modelViews.Add(_modelView) ' Add to list
            End If
        Next

        ' Write model view count
        Call _stream.Write(_modelViews.Count)

        ' Each view is written as its id, then the count and indexes of its groups, then the count
        ' and indexes of its filters. The loader reads the id itself and passes the rest to the
        ' view's own loader, so this layout must match that loader.
        For Each _modelView As ModelView In _modelViews

            ' Add id
            Call _stream.Write(_modelView.Id.ToString)

            ' Inscope RowGroups
            Call _stream.Write(_modelView.RowGroups.Count)
            For Each _rowViewGroup As RowViewGroup In _modelView.RowGroups
                Call _stream.Write(_rowViewGroup.Index)
            Next

            ' Filters
            Call _stream.Write(_modelView.RowGroupFilters.Count)
            For Each _groupFilter As RowViewGroup In _modelView.RowGroupFilters
                Call _stream.Write(_groupFilter.Index)
            Next

        Next

        ' Write end section for ModelView collection
        Call _stream.CloseAndFlush()

#End Region

        ' End model section ------------------------------------------------------------------------------------------
        Call outerstream.WriteByte(0)

    End Sub

    ''' <summary>
    ''' Pre-order recursion, so recursion depth equals the nesting depth of the groups.
    ''' </summary>
    Private Sub _saveRowGroups(rowGroup As RowGroupBase, outerstream As StreamSectionWriter)

        ' Use a recursive procedure here

        ' Begin a new RowGroup
        Call rowGroup._save(outerstream)

        ' Save subgroups
        For Each _subGroup In rowGroup.RowSubGroups

            ' Save new subgroups (recursive call)
            Call _saveRowGroups(_subGroup, outerstream)

        Next

        ' End save process

    End Sub

    ''' <summary>
    ''' Reads sections until _readSection returns false. Sections may come in any order, and unknown
    ''' ones are skipped rather than failing the load.
    ''' </summary>
    Friend Sub _load(reader As StreamSectionReader, merge As Boolean)

        ' Load model sections

        ' Define working variables
        Dim _categoryCount As Integer
        Dim _section As Cube.StreamSectionByte
        Dim _groupCount As Integer
        Dim _parentMapping As Dictionary(Of RowGroupBase, Integer)
        Dim _modelView As ModelView
        Dim _viewCount As Integer
        Dim _viewId As String
        Dim _parentGroup As RowGroupBase
        Dim _parentIndex As Integer

        ' Read sections
        While Cube._readSection(reader, _section)

            Select Case _section

                Case Cube.StreamSectionByte.Model_RowGroupCategoryCollection

                    ' Row group categories
                    Call reader.BeginSection(Cube.StreamSectionByte.Model_RowGroupCategoryCollection.ToString)
                    _categoryCount = reader.ReadInt32()
                    ' A count of zero or less reads no records.
                    For _categoryIndex As Integer = 1 To _categoryCount
                        Call GroupCategories._load(reader, merge)
                    Next

                Case Cube.StreamSectionByte.Model_RowGroupCollection

                    ' Row groups
                    _parentMapping = New Dictionary(Of RowGroupBase, Integer)
                    Call reader.BeginSection(Cube.StreamSectionByte.Model_RowGroupCollection.ToString)
                    _groupCount = reader.ReadInt32()
                    For _groupIndex As Integer = 1 To _groupCount
                        Call Groups._load(reader, merge, _parentMapping)
                    Next

                    ' Set parent groups
                    For Each _pair As KeyValuePair(Of RowGroupBase, Integer) In _parentMapping
                        ' The stored parent index is translated through _mapGroupIndex, which
                        ' depends on merge, before lookup.
                        _parentIndex = Cube._mapGroupIndex(_pair.Value, merge)
                        _parentGroup = Groups.Find(New GroupKey(_parentIndex))
                        ' If the parent is not found, the group is left without a parent and no
                        ' error is raised.
                        If _parentGroup Is Nothing Then
                            Continue For
                        End If
                        Call _pair.Key._setParent(_parentGroup)
                    Next

                Case Cube.StreamSectionByte.Model_ModelViewCollection

                    ' Model views
                    Call reader.BeginSection(Cube.StreamSectionByte.Model_ModelViewCollection.ToString)
                    _viewCount = reader.ReadInt32()
                    For _viewIndex As Integer = 1 To _viewCount
                        _viewId = reader.ReadString()
                        ' The id was written with Guid.ToString, so New Guid parses it back. Text
                        ' that is not a GUID throws FormatException.
                        _modelView = ModelViews(New Guid(_viewId))
                        Call _modelView._load(reader, merge)
                    Next

                Case Else

                    ' Unknown section
                    Call reader.SkipSection()

            End Select

        End While

    End Sub

    ''' <summary>
    ''' Groups table indexes by TableType in ModelTables order. Only the MemoryStream list is
    ''' persisted here.
    ''' </summary>
    Private Sub _loadTables()

        ' Load blocktable metadata into the collection dictionaries

        ' Define working variables
        Dim _tableIndexes As List(Of Integer)
        Dim _typeMapping As Dictionary(Of TableType, List(Of Integer))

        ' Initialised so the ByRef argument to TryGetValue is not an unassigned local.
        _tableIndexes = Nothing

        ' Create empty dictionaries
        _typeMapping = New Dictionary(Of TableType, List(Of Integer))(5)

        ' Load mapping from tables
        For Each _table As Table In ModelTables

            If _typeMapping.TryGetValue(_table.TableType, _tableIndexes) Then
                _tableIndexes.Add(_table.Index)
            Else
                ' Create emtpy index list
                _tableIndexes = New List(Of Integer)
                _tableIndexes.Add(_table.Index)

                ' Add mapping
                Call _typeMapping.Add(_table.TableType, _tableIndexes)
            End If

        Next

        ' Save metadata item
        Call _typeDictSet(TableType.MemoryStream, _tagConstants.MetadataIndexList, _typeMapping)

    End Sub

    ''' <summary>
    ''' Stores the list for itemType as comma-separated indexes. If the type has no tables, the key
    ''' is removed so no stale list remains.
    ''' </summary>
    Private Sub _typeDictSet(itemType As TableType, metadataKey As String, dict As Dictionary(Of TableType, List(Of Integer)))

        ' Set item in metadata dictionary

        ' Define working variables
        Dim written As Boolean
        Dim _indexList As List(Of Integer)
        Dim _metadataString As String

        ' Initialize
        written = False
        _indexList = Nothing
        _metadataString = String.Empty

        ' If table has been added, save metadata
        If dict.TryGetValue(itemType, _indexList) Then

            ' Write items into metadata string
            For Each _itemRef In _indexList

                ' Add separator if not first item
                If written Then
                    ' A separator goes before every item except the first, so [3, 7, 9] becomes
                    ' "3,7,9".
                    _metadataString &= ","
                Else
                    written = True
                End If

                ' Add metadata value
                _metadataString &= _itemRef.ToString

            Next

            ' Update metadata
            Metadata.SetItem(metadataKey, _metadataString)
        Else
            ' Remove metadata value
            Metadata.RemoveItem(metadataKey)
        End If

    End Sub

    ''' <summary>
    ''' Merges the four metadata index lists into one map from index to type. If an index appears in
    ''' more than one list, the earliest list wins.
    ''' </summary>
    Private Function _typeDictGet() As Dictionary(Of Integer, TableType)

        ' Return stored table items

        ' Create new dictionary
        _typeDictGet = New Dictionary(Of Integer, TableType)

        ' Add valid keys to the dictionary
        Call _typeDictDo(TableType.MemoryStream, _tagConstants.MetadataIndexList, _typeDictGet)
        Call _typeDictDo(TableType.MemoryStream, _tagConstants.MetadataIndexPoints, _typeDictGet)
        Call _typeDictDo(TableType.MemoryStream, _tagConstants.MetadataIndexSymbols, _typeDictGet)
        Call _typeDictDo(TableType.MemoryStream, _tagConstants.MetadataIndexTables, _typeDictGet)

    End Function

    Private Sub _typeDictDo(itemType As TableType, metadataKey As String, ByRef dict As Dictionary(Of Integer, TableType))

        ' Define working variables
        Dim _metadataString As String
        Dim _metadataIndices() As String
        Dim _actIndex As Integer

        ' Initialize
        _metadataString = String.Empty

        ' Get metadata string
        If Metadata.TryGetValue(metadataKey, _metadataString) Then

            ' Parse metadata
            _metadataIndices = _metadataString.Split(","c)

            ' Entries that do not parse as integers are skipped. This includes the single empty
            ' entry produced by an empty string.
            For Each _index As String In _metadataIndices

                ' Initial value
                If Integer.TryParse(_index, _actIndex) Then
                    ' Check key existence
                    If dict.ContainsKey(_actIndex) Then
                        ' Duplicates are skipped because Dictionary.Add would throw on an existing
                        ' key.
                        Continue For
                    End If

                    ' Add to collection
                    Call dict.Add(_actIndex, itemType)

                End If


            Next

        End If

    End Sub

#End Region

End Class
End Namespace
