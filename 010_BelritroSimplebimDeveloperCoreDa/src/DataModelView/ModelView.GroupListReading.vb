' Restores a model view's group membership from a serialized stream and sets up its classification
' state. Deserialization reads two counted lists of group ids in a fixed order: first the groups
' of the view, resolved through the model's group collection, then the filtered-in subset,
' resolved through the view's own Groups. The second list therefore relies on the first having
' already filled Groups. Classification setup creates the view-level collection and then asks
' every table view in TablesByKey to initialize its own.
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
#End Region

#Region "Methods"
#Region "Constructors"
#End Region

#Region "Serialization"

        ''' <summary>
        ''' Reads exactly two sections in sequence, so the reader must be positioned at the group
        ''' count and is left just past the filtered-in ids.
        ''' </summary>
        Friend Sub DeserializeGroups(reader As StreamSectionReader, remap As Boolean)
            Dim count As Integer
            Dim group As RowGroupBase
            Dim groupId As Integer

            ' A count of zero gives an empty For range, so no ids are read for this section.
            count = reader.ReadInt32()
            For i As Integer = 1 To count
                ' The remap flag is passed through unchanged to the cube's id reader.
                groupId = Me.Cube.ReadGroupId(reader, remap)
                ' CType throws InvalidCastException if the model's group is not a RowGroupBase,
                ' which aborts the rest of the read.
                group = CType(Me.Model.Groups(New GroupKey(groupId)), RowGroupBase)
                Me.Groups.Add(group)
            Next

            count = reader.ReadInt32()
            For j As Integer = 1 To count
                groupId = Me.Cube.ReadGroupId(reader, remap)
                ' The id is passed to Me.Groups rather than the model, so it can only reach a
                ' group added by the first loop.
                Me.FilteredInGroups.Add(Me.Groups(groupId))
            Next
        End Sub
#End Region

#Region "Extensions and tool methods"
        Friend Sub InitializeClassification()
            ' A new collection replaces any earlier one before the table views initialize theirs.
            _classification = New TableViewClassificationCollection(Me)
            For Each tableView As TableView In Me.TablesByKey
                tableView.InitializeClassification()
            Next
        End Sub


#End Region

#End Region

#Region "Properties"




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
