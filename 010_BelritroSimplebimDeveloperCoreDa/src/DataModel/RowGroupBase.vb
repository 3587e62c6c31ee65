' Defines the abstract base for a model row group, which holds a key, a GUID, a name, parent and
' child groups, local rows, metadata, identities and a classification. InitializeFields gives each
' new group a fresh counter key, a new GUID and empty collections, and SetIdentity can later
' overwrite the identity fields with loaded values. Write serializes these fields in a fixed order
' that a reader must follow, then lets the subclass append its own data. PrepareReplace copies
' identity and hierarchy from another group so that this instance can take its place. Subclasses
' supply the hooks for serialization, replacement, child changes and disposal.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Calc.Decimator

Namespace DataModel
Partial Public MustInherit Class RowGroupBase
	Implements IDisposable

	Private _keyValue As Integer
	Private _childGroups As HashSet(Of RowGroupBase)
	Private _ungroupedRowGroup As UngroupedRowGroup
	Private _localRows As RowCollection
	Private _localRowsReadOnly As RowReadOnlyCollection
	''' <summary>
	''' Shared by all instances, and each InitializeFields call increments it before use, so the
	''' first group initialized gets 1 and the second gets 2.
	''' </summary>
	Private Shared _nextKey As Integer
	Private _hasChildGroupsCache As Boolean?
	Private _isDisposed As Boolean

	Public Event NameChanged As RowGroupNameChangedEventHandler

	Public Event ClassificationChanged As RowGroupClassificationChangedEventHandler

	Public Event ParentChanged As RowGroupParentChangedEventHandler

	Public Event RowsAdded As RowGroupRowsAddedEventHandler

	Public Event RowsSet As RowGroupRowsSetEventHandler

	Public Event RowsRemoved As RowGroupRowsRemovedEventHandler

	Public Event RowsCleared As RowGroupRowsClearedEventHandler


	Protected MustOverride Sub AppendChildToStream(section As StreamSectionWriter)
	Protected MustOverride Sub HandlePrepareReplace(other As RowGroupBase)
	Public MustOverride ReadOnly Property GroupType As RowGroupType

	Public MustOverride ReadOnly Property CanHaveLocalRows As Boolean
	Public MustOverride ReadOnly Property CanFilterChildGroups As Boolean

	Protected MustOverride Sub UpdateRowsIfNeeded()

	Friend Overridable Sub UpdateCore()
	End Sub

	' Subclasses can implement this method for being notified through addition of a group to the children collection
	Protected MustOverride Sub HandleChildGroupAdded(item As RowGroupBase)

	' Subclasses can implement this method for being notified through removal of a group from the children collection
	Protected MustOverride Sub HandleChildGroupRemoved(item As RowGroupBase)

	Public Overridable ReadOnly Property DebuggerDisplayValue As String
		Get
			Return Me.DebuggerDisplayValueBase(Me.GroupType.ToString())
		End Get
	End Property

	' subclasses can implement to run code differently under a RowGroupReader or a Modeler
	Protected MustOverride Sub HandleBaseDisposing()



	Private Sub InitializeFields()
		' A null or empty name becomes String.Empty, and any other name is trimmed, so "  Walls "
		' is stored as "Walls".
		If String.IsNullOrEmpty(Me._name) Then
			Me._name = String.Empty
		Else
			Me._name = Trim(Me._name)
		End If
		_nextKey += 1
		Me._keyValue = _nextKey
		Me._guid = System.Guid.NewGuid()
		Me._localRows = New RowCollection()
		Me._metadata = New MetadataCollection()
		Me._identities = New IdentityCollection()
		Me._childGroups = New HashSet(Of RowGroupBase)()
		Me._groupProperties = New RowGroupPropertyCollection(Me)
		Me._collectRowsFromChildGroups = True
	End Sub

	Friend Sub SetIdentity(ByVal metadata As MetadataCollection, ByVal name As String, ByVal identities As IdentityCollection, ByVal collectRowsFromChildGroups As Boolean)
		Me._metadata = metadata
		' The name must be GUID text, because the Guid constructor throws on any other format.
		Me._guid = New System.Guid(name)
		Me._identities = identities
		Me._collectRowsFromChildGroups = collectRowsFromChildGroups
	End Sub

	Friend Sub Write(ByVal section As StreamSectionWriter)
		Dim metadataSection As StreamSectionWriter
		' The field order below forms the stream layout, so a reader must read the fields in
		' exactly this sequence.
		section.WriteInt32(Me.KeyValue)
		section.WriteString(Me._guid.ToString())
		section.WriteString(Me._name)
		If Me._classification IsNot Nothing Then
			section.WriteInt32(Me._classification.GetKey)
		Else
			' -1 marks a missing classification, and the same marker is used for a missing parent
			' below.
			section.WriteInt32(-1)
		End If
		If Me._parentGroup IsNot Nothing Then
			section.WriteInt32(Me._parentGroup.KeyValue)
		Else
			section.WriteInt32(-1)
		End If
		section.WriteBoolean(Me._collectRowsFromChildGroups)
		' The boolean flag tells a reader whether a count and a list of identity keys follow, so
		' no count is written when the list is empty.
		If Me._identities.Count <> 0 Then
			section.WriteBoolean(True)
			section.WriteInt32(Me._identities.Count)
			For Each identity As IdentityBase In Me._identities
				section.WriteInt32(identity.KeyValue)
			Next
		Else
			section.WriteBoolean(False)
		End If
		' Metadata goes into its own nested section with id 3, which is closed before the subclass
		' and property data are appended after it.
		metadataSection = New StreamSectionWriter(3, section)
		Me._metadata.Serialize(metadataSection, False)
		metadataSection.Close()
		Me.AppendChildToStream(section)
		Me.GroupProperties.Write(section)
	End Sub

	Friend Sub RegisterWithinModel(ByVal parent As ModelRowGroupCollection)
		Me._collection = parent
	End Sub

	Friend Sub PrepareReplace(ByVal other As RowGroupBase)
		Me.HandlePrepareReplace(other)
		Me._keyValue = other._keyValue
		Me._guid = other._guid
		' This goes through the ParentGroup property rather than the field, so any logic in its
		' setter runs.
		Me.ParentGroup = other._parentGroup
		' The set is copied, so later child changes on either group do not affect the other's set.
		Me._childGroups = New HashSet(Of RowGroupBase)(other._childGroups)
		Me._classification = other._classification
		Me._raiseEvents = other._raiseEvents
		Me._collection = other._collection
		' The children are re-pointed at this instance so that they stop referring to the replaced
		' group.
		For Each child As RowGroupBase In Me._childGroups
			child.ParentGroup = Me
		Next
	End Sub

	Public Property RaiseEvents As Boolean
		Get
			Return Me._raiseEvents
		End Get
		Set(value As Boolean)
			Me._raiseEvents = value
		End Set
	End Property

	Public ReadOnly Property Key As GroupKey
		Get
			' The key is built from _groupId, not from _keyValue.
			Return New GroupKey(Me._groupId)
		End Get
	End Property

	Friend ReadOnly Property KeyValue As Integer
		Get
			Return Me.Key.Value
		End Get
	End Property

	Public ReadOnly Property IsConnected As Boolean
		Get
			Me.CheckDisposed()
			' This becomes true after RegisterWithinModel or PrepareReplace assigns _collection.
			Return Me._collection IsNot Nothing
		End Get
	End Property

	Public Property Guid As System.Guid
		Get
			Return Me._guid
		End Get
		Set(value As System.Guid)
			Me._guid = value
		End Set
	End Property


	Public ReadOnly Property Model As Model
		Get
			Me.CheckDisposed()
			Return Me._model
		End Get
	End Property

	''' <summary>
	''' True for a group its model's group collection does not hold, such as a template's temporary group
	''' (kept outside model.Groups): the model neither raises nor collects its changes (Model.RowEventRaisers.vb/.RowGroupEventRaisers.vb/.RowGroupNotifications.vb test it).
	''' </summary>
	Friend ReadOnly Property IsTemporary As Boolean
		Get
			Return Not Me.Model.Groups.Contains(Me.Key)
		End Get
	End Property




End Class


End Namespace
