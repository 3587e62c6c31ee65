Option Strict On
Imports Belritro.GeometryEngineering.Math
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.MetaData
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView
    ''' <summary>
    ''' Represents a model view of a model. All direct representatives (subsets) and classifications (classificationviews) are interpreted in the context of a model view.<br/>
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("Model view of model : {Model.Name}")>
    Partial Public MustInherit Class ModelView
        Implements IDisposable, IWithAppearance3D, IComparable(Of ModelView)

#Region "Declarations"

#Region "Private"
        Private _typeGuid As Guid
        Private _instanceGuid As Guid
        Private _metaModelViewConfigurationVersionNumber As Integer
        Private _tables As ModelViewInscopeTableCollection
        Private _classification As TableViewClassificationCollection
        Private _elementViewAssignments As Dictionary(Of Integer, Integer)
        Private _elementAssignments As Dictionary(Of Integer, Integer)
        Private _keyToRowViewDictionary As Dictionary(Of ActorKey, RowView)
        Private _referenceGeometryChangesSinceLastUpdate As Boolean
        Private _configurationChangesSinceLastUpdate As Boolean
        Private _columnSelectionChangesSinceLastUpdate As Boolean
        Private _changeEventArgs As ModelViewChangeEventArgs
        Private _updateInterval_ms As Integer
#End Region

#Region "Const"
        Private Const UpdateInterval_ms As Integer = 100
#End Region

#Region "Events"

        Private _isDisposed As Boolean

#End Region
        ''' <summary>
        ''' Each derived view supplies its own drag solver.
        ''' </summary>
        Public MustOverride ReadOnly Property DefaultDragSolver As DragSolver
#End Region

#Region "Methods"
#Region "Constructors"
        ''' <summary>
        ''' The constructor is protected because the class is MustInherit. All field setup goes
        ''' through Initialize.
        ''' </summary>
        Protected Sub New()
            Initialize()
        End Sub
#End Region

#Region "Serialization"
        Friend Sub Serialize(writer As StreamSectionWriter)
            Dim rowViewsByTable As Dictionary(Of Integer, List(Of Integer))
            Dim rowView As RowView = Nothing
            Dim modelViewWriter As StreamSectionWriter
            Dim sectionWriter As StreamSectionWriter
            Dim tableView As TableView
            Dim count As Integer
            Dim rowId As Integer

            ' Both guids are written to the outer writer before the model view section opens, so
            ' they sit outside that section. Reading InstanceGuid here creates and keeps a new
            ' guid if none was set.
            writer.Write(_typeGuid)
            writer.Write(Me.InstanceGuid)
            modelViewWriter = New StreamSectionWriter(CByte(24), writer)

            sectionWriter = New StreamSectionWriter(CByte(25), modelViewWriter)
            sectionWriter.Write(_tables.Count)
            For Each tableView In _tables
                tableView.Serialize(sectionWriter)
            Next
            ' Each sub-section is closed before the next one is opened on modelViewWriter.
            sectionWriter.Close()

            ' Table classifications, column classifications and row classifications all share one
            ' section. That section is closed only after the row classifications have been
            ' written.
            sectionWriter = New StreamSectionWriter(CByte(26), modelViewWriter)
            _classification.Serialize(sectionWriter)

            ' This counting loop must use the same test as the writing loop below, because the
            ' count written here tells the reader how many entries follow.
            count = 0
            For Each tableView In _tables
                If Not tableView.ColumnClassifications.IsEmpty Then
                    count += 1
                End If
            Next
            ' The count is written even when it is zero, so a reader always finds this integer.
            ' The row classification count follows the same rule.
            sectionWriter.Write(count)
            If count > 0 Then
                For Each tableView In _tables
                    If Not tableView.ColumnClassifications.IsEmpty Then
                        tableView.SerializeColumnClassifications(sectionWriter)
                    End If
                Next
            End If

            count = 0
            For Each tableView In _tables
                If Not tableView.RowClassifications.IsEmpty Then
                    count += 1
                End If
            Next
            sectionWriter.Write(count)
            If count > 0 Then
                For Each tableView In _tables
                    If Not tableView.RowClassifications.IsEmpty Then
                        tableView.SerializeRowClassifications(sectionWriter)
                    End If
                Next
            End If
            sectionWriter.Close()

            ' Maps a table id to the ids of its overridden in-scope rows. For example, if table 5
            ' has an override and rows 7 and 9 do too, the output is 5, table key, 2, 7, key of 7,
            ' 9, key of 9. If table 6 has no override but row 3 does, the output is 6, -1, 1, 3,
            ' key of 3.
            rowViewsByTable = New Dictionary(Of Integer, List(Of Integer))
            For Each tableView In _tables
                If tableView.HasAppearance3DOverride Then
                    ' A table with its own override gets an entry even when none of its rows is
                    ' overridden; it is then written with a row count of 0.
                    rowViewsByTable.Add(tableView.Id, New List(Of Integer))
                End If
                ' Only in-scope rows are considered, so overrides on rows outside the scope are
                ' not saved.
                For Each rowView In tableView.InScopeRows
                    If rowView.HasAppearance3DOverride Then
                        ' The table may already have an entry from the step above, and
                        ' Dictionary.Add throws on a duplicate key, so the entry is only created
                        ' once.
                        If Not rowViewsByTable.ContainsKey(tableView.Id) Then
                            rowViewsByTable.Add(tableView.Id, New List(Of Integer))
                        End If
                        rowViewsByTable(tableView.Id).Add(rowView.Id)
                    End If
                Next
            Next

            ' The appearance override section is written only when at least one table or in-scope
            ' row has an override, so a reader has to accept a stream in which this section is
            ' absent.
            If rowViewsByTable.Count > 0 Then
                sectionWriter = New StreamSectionWriter(CByte(28), modelViewWriter)
                sectionWriter.Write(rowViewsByTable.Count)
                For Each entry As KeyValuePair(Of Integer, List(Of Integer)) In rowViewsByTable
                    ' Tables and rows are looked up again by id, so the ids stored in the
                    ' dictionary must still resolve in Tables and InScopeRows at this point.
                    tableView = Me.Tables(entry.Key)
                    sectionWriter.Write(tableView.Id)
                    ' Tables with no override of their own are listed only because one of their
                    ' rows has one; they are written with -1 in place of an appearance key.
                    If Not tableView.HasAppearance3DOverride Then
                        sectionWriter.Write(-1)
                    Else
                        sectionWriter.Write(tableView.Appearance3DOverride.Key)
                    End If
                    sectionWriter.Write(entry.Value.Count)
                    For Each rowId In entry.Value
                        rowView = tableView.InScopeRows(rowId)
                        sectionWriter.Write(rowView.Id)
                        sectionWriter.Write(rowView.Appearance3DOverride.Key)
                    Next
                Next
                sectionWriter.Close()
            End If

            ' The zero byte is written to the model view section after every sub-section has been
            ' closed, so it always follows the last sub-section, whether or not the appearance
            ' override section was written.
            modelViewWriter.Write(CByte(0))
            modelViewWriter.Close()
        End Sub

        ''' <summary>
        ''' Reads two lists of group ids: first the groups in scope, then the filtered-in groups.
        ''' The remap flag is passed through to Cube.ReadGroupId for every id. This requires a
        ''' connected, undisposed model, because Cube returns Nothing otherwise.
        ''' </summary>
        Friend Sub DeserializeGroups(reader As StreamSectionReader, remap As Boolean)
            Dim count As Integer
            Dim group As RowGroupBase
            Dim groupId As Integer

            count = reader.ReadInt32()
            ' A count of zero or less reads nothing.
            For i As Integer = 1 To count
                groupId = Me.Cube.ReadGroupId(reader, remap)
                ' The group must already exist in Model.Groups, and it must be a RowGroupBase, or
                ' the cast fails.
                group = CType(Me.Model.Groups(New GroupKey(groupId)), RowGroupBase)
                Me.Groups.Add(group)
            Next

            count = reader.ReadInt32()
            For j As Integer = 1 To count
                groupId = Me.Cube.ReadGroupId(reader, remap)
                ' The lookup relies on the group having been added to Groups in the first loop, so
                ' the in-scope list must always come before the filtered-in list.
                Me.FilteredInGroups.Add(Me.Groups(groupId))
            Next
        End Sub
#End Region

#Region "Extensions and tool methods"
        Friend Sub InitializeClassification()
            ' The collection is replaced before the tables re-initialize, so the tables work
            ' against the new collection.
            _classification = New TableViewClassificationCollection(Me)
            For Each tableView As TableView In Me.Tables
                tableView.InitializeClassification()
            Next
        End Sub

        Friend Sub SetTypeGuid(typeGuid As Guid)
            ' Only the first non-empty type guid is kept. Later calls are ignored once a value is
            ' set.
            If _typeGuid.Equals(Guid.Empty) Then
                _typeGuid = typeGuid
            End If
        End Sub

        Friend Sub SetInstanceGuid(instanceGuid As Guid)
            ' Unlike the type guid, the instance guid is overwritten on every call.
            _instanceGuid = instanceGuid
        End Sub
#End Region

#End Region

#Region "Properties"
        Public ReadOnly Property TypeGuid As Guid
            Get
                Return _typeGuid
            End Get
        End Property

        Public ReadOnly Property InstanceGuid As Guid
            Get
                ' The guid is created on first read, so the value stays stable for the life of the
                ' view. If SetInstanceGuid sets Guid.Empty, a fresh guid is generated on the next
                ' read.
                If _instanceGuid.Equals(Guid.Empty) Then
                    _instanceGuid = Guid.NewGuid()
                End If
                Return _instanceGuid
            End Get
        End Property

        Public ReadOnly Property Model As Model
            Get
                CheckDisposed()
                Return _model
            End Get
        End Property

        Public ReadOnly Property ModelKey As ModelKey
            Get
                ' A new key is built on every read from the configuration version number, so
                ' callers get a separate instance each time.
                Dim key As New ModelKey(_metaModelViewConfigurationVersionNumber)
                Return key
            End Get
        End Property

        Public ReadOnly Property Cube As Cube
            Get
                ' The disposed check runs first. After it, a missing model or a disposed model
                ' yields Nothing rather than an exception.
                CheckDisposed()
                If _model Is Nothing Then
                    Return Nothing
                End If
                If _model.IsDisposed Then
                    Return Nothing
                End If
                Return _model.Cube
            End Get
        End Property
#End Region

#Region "simplebim.Developer"

#Region "Declarations"


#End Region

#Region "Methods"
#Region "Constructors"

#End Region

#Region "Serialization"


#End Region

#Region "Extension and tool methods"


#End Region
#End Region

#Region "Properties"


#End Region
#End Region

#Region "Designer"
#Region "Methods"
#Region "Extension and tool methods"


#End Region
#End Region

#Region "Properties"


#End Region
#End Region

    End Class
End Namespace
