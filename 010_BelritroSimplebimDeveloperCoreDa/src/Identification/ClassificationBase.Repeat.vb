Option Infer Off
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace Identification
	''' <summary>
	''' The debugger shows the name and source key through DebuggerDisplayValue.
	''' </summary>
	<DebuggerDisplay("{DebuggerDisplayValue}")> _
	Public MustInherit Class ClassificationBase
		Implements IComparable(Of ClassificationBase)
		Implements IDisposable

		Private _key As Integer
		Private _sourceKey As String
		Private _name As String
		Private _description As String

		' Uplinks
		Private _parent As ClassificationBase
		''' <summary>
		''' Keyed by each child's KeyValue, which is its integer key.
		''' </summary>
		Private _children As Dictionary(Of Integer, ClassificationBase)
		Private _poniterToSystem As ClassificationBase
		''' <summary>
		''' True once the system has been looked up, even if the result was Nothing.
		''' </summary>
		Private _isSystemClassificationHasSearched As Boolean

		Private _rootPointer As ClassificationBase
		Private _isRootSearched As Boolean

		' Evidence
		Private _metadata As MetadataCollection

		' Downlink
		Private _classificationsCubeReference As Cube
		Private _isDisposed As Boolean

		Protected Sub New(sourceKeyValue As String,
						  name As String,
						  description As String,
						  cube As Cube)
			Me._sourceKey = sourceKeyValue

			Me._rootPointer = Nothing
			Me._children = New Dictionary(Of Integer, ClassificationBase)
			Me._metadata = New MetadataCollection

			Me._name = name

			' Stays -1 until SetKey assigns the key that is unique in the cube.
			Me._key = -1

			Me._classificationsCubeReference = cube
			Me._description = description

			' Initialize path so initial value is correctly calculated
			Me._parent = Nothing
			Me._poniterToSystem = Nothing
		End Sub

		''' <summary>
		''' Gets the key of the classification which is an unique identifier in 
		''' the active cube.
		''' </summary>
		Public ReadOnly Property Key() As ClassificationKey
			Get
				' A new ClassificationKey is built on every read, wrapping the internal integer.
				Return New ClassificationKey(Me._key)
			End Get
		End Property

		''' <summary>
		''' Gets the name of the classification. It identifies that classification 
		''' with the name on a user where the key value is internal one.
		''' </summary>
		Public ReadOnly Property Name() As String
			Get
				Return Me._name
			End Get
		End Property

		''' <summary>
		''' Gets some string which inform on a content of the classification.
		''' </summary>
		Public ReadOnly Property Description() As String
			Get
				Return Me._description
			End Get
		End Property

		''' <summary>
		''' Gets an original (source) key for which the classification has been created. For the source 
		''' model it is saved inside the data field of the model. The source key is read 
		''' during an ID annotation of the model.
		''' </summary>
		Public ReadOnly Property SourceKey As String
			Get
				Return Me._sourceKey
			End Get
		End Property

		''' <summary>
		''' Updates the classification with a new values which are gets from a
		''' identification source.
		''' </summary>
		Public Sub Upgrade(key As String, parent As ClassificationBase, source As IdentificationSource)
			Me._sourceKey = key

			If Not parent Is Nothing Then
				' The old parent's dictionary entry is removed before the new link is made, so
				' moving a node back under the same parent does not make Add meet a duplicate key.
				' Only the upward link is cut; this node's own children stay attached and move
				' with it.
				Me.Unlink()

				If Not parent Is Nothing Then Me.SetParent(parent)

				' System is an attribute which is calculated from the parent link,
				'  cached values of the classification and its children need to be invalidated right now.
				Me.InternalCleanCacheValues()
			End If

			' The new key and parent are already applied at this point, so a Nothing source still
			' changes the node's position in the tree.
			If source Is Nothing Then Return

			' Only a SemanticClassification takes the values from the source; other kinds keep
			' just the new key and parent.
			If TypeOf Me Is SemanticClassification Then DirectCast(Me, SemanticClassification).Update(source)
		End Sub

		''' <summary>
		''' Remove the classification from a parent and clean up it's all uplinks.
		''' </summary>
		Private Sub Unlink()
			If Not Me._parent Is Nothing Then Me._parent._children.Remove(Me._key)

			' Remove parent
			Me._parent = Nothing
		End Sub

		Private Sub InternalCleanCacheValues()
			Me._isSystemClassificationHasSearched = False
			Me._poniterToSystem = Nothing
			Me._isRootSearched = False
			Me._rootPointer = Nothing

			For Each child As ClassificationBase In Me.Children
				child.InternalCleanCacheValues()
			Next
		End Sub

		''' <summary>
		''' Set new parent and add the classification to the children dictionary
		''' of the new parent.
		''' </summary>
		Friend Sub SetParent(classificationNewParent As ClassificationBase)
			' Parent have to point to the children
			Me._parent = classificationNewParent
			' The dictionary is keyed by KeyValue, so SetKey has to run before this call, because
			' a node still at -1 shares its key with every other unkeyed node. Add throws if the
			' new parent already holds a child with the same key, and Unlink later removes the
			' entry by the current key, so the key must not change while the node is attached.
			Me._parent._children.Add(Me.KeyValue, Me)
		End Sub

		''' <summary>
		''' Sets the value of key only at the internal classification constructor.
		''' </summary>
		Friend Sub SetKey(keyValue As Integer)
			Me._key = keyValue
		End Sub

		''' <summary>
		''' Gets the Integer value of the classificationKey. The property can use only Friend
		''' classes for to get the keyValue content because it is not recommended to give it out.
		''' </summary>
		Friend ReadOnly Property KeyValue As Integer
			Get
				Return Me._key
			End Get
		End Property

		''' <summary>
		''' Internal search with immediate key value condition, all output options are
		''' handled by an internal writable parameters.
		''' </summary>
		''' <param name="classificationKeyValue">Integer key value to be found.</param>
		''' <param name="classificationFounded">This parameter is set to founded classification if such classification has been founded, othervise it isn't touched.</param>
		''' <returns>True if the classification or one of its ancestors has the key value, othervise false.</returns>
		Friend Function IsEqualOrAncestorOf(classificationKeyValue As Integer,
											ByRef classificationFounded As ClassificationBase) As Boolean
			' The test includes this node, so a match on its own key sets classificationFounded to
			' Me. On a False result the ByRef argument keeps whatever value the caller passed in.
			If Me.KeyValue = classificationKeyValue Then
				classificationFounded = Me
				Return True
			ElseIf Not Me.HasParent Then
				Return False
			End If

			Return DirectCast(Me.Parent, ClassificationBase).IsEqualOrAncestorOf(classificationKeyValue,
																				 classificationFounded)
		End Function

		''' <summary>
		''' Internal search with immediate key value condition which starts at the parent, all output options are
		''' handled by an internal writable parameters.
		''' </summary>
		''' <param name="classificationKeyValue">Integer key value to be found.</param>
		''' <param name="classificationFounded">This parameter is set to founded classification if such classification has been founded, othervise it isn't touched.</param>
		''' <returns>True if one of the ancestors has the key value, othervise false.</returns>
		Friend Function IsAncestorOfPartialKey(classificationKeyValue As Integer,
											   ByRef classificationFounded As ClassificationBase) As Boolean
			' This starts at the parent, so this node's own key never matches.
			If Not Me.HasParent Then
				Return False
			End If

			Return DirectCast(Me.Parent, ClassificationBase).IsEqualOrAncestorOf(classificationKeyValue,
																				 classificationFounded)
		End Function
#Region "Metadata Evidences"
		''' <summary>
		''' Gets the metadata pack of the classification.
		''' </summary>
		Public ReadOnly Property Metadata() As MetadataCollection
			Get
				Return Me._metadata
			End Get
		End Property

		''' <summary>
		''' Gets metadata with inherited properties from ancestors also.
		''' </summary>
		Public Function GetInheritedMetadata() As MetadataReadonlyCollection
			Dim metadatas As MetadataCollection = New MetadataCollection

			Me.OnAddingInheritedParameters(metadatas)

			Return metadatas.AsReadOnly()
		End Function

		''' <summary>
		''' Ancestors are written first and this node's items last, so for the same key the nearer
		''' classification's SetItem call comes after the farther one's. If the root holds A and a
		''' child also sets A, the child's call is the one applied last.
		''' </summary>
		Private Sub OnAddingInheritedParameters(metadatas As MetadataCollection)
			If Me.HasParent Then DirectCast(Me.Parent, ClassificationBase).OnAddingInheritedParameters(metadatas)

			For Each metadata As MetadataItem In Me.Metadata.Items
				metadatas.SetItem(metadata.Key, metadata.Value)
			Next
		End Sub
#End Region

#Region "TreeLink"
		''' <summary>
		''' Gets a value if the classification has no parent.
		''' </summary>
		Public ReadOnly Property IsRoot() As Boolean
			Get
				Return Me._parent Is Nothing
			End Get
		End Property

		Private Function GetRoot() As ClassificationBase
			' A system parent ends the climb, so the top user classification under a system is its
			' own root. With system S, child A and grandchild B, B.Root and A.Root are both A and
			' S.Root is S.
			If Me._parent Is Nothing Then
				' Root element has no parent
				Return Me
			ElseIf Me._parent.IsSystem Then
				' Parent is a system element and the classification with all its child elements
				' is the top of the tree below that system.
				Return Me
			Else
				' Parent is an user element and this classification is part of the same tree.
				Return DirectCast(Me._parent, ClassificationBase).GetRoot()
			End If
		End Function

		''' <summary>
		''' Gets the root object of a classification tree.
		''' </summary>
		Public ReadOnly Property Root() As ClassificationBase
			Get
				' The result is worked out on first read and kept in _rootPointer from then on.
				If Not Me._isRootSearched Then
					Me._rootPointer = DirectCast(Me.GetRoot(), ClassificationBase)
					Me._isRootSearched = True
				End If

				Return Me._rootPointer
			End Get
		End Property

		Private Function GetSystem() As ClassificationBase
			' The classification itself is a system.
			If TypeOf Me Is SemanticClassificationSystem Then Return Me
			If TypeOf Me Is NamedClassificationSystem Then Return Me

			' Root element which is not a system has no system.
			If Me._parent Is Nothing Then Return Nothing

			' Obtain the first system ancestor.
			Return DirectCast(Me._parent, ClassificationBase).GetSystem()
		End Function

		''' <summary>
		''' Gets classification object which is system and descendant of which is caller classification. If is caller classification (instance)
		''' system then returns itself.
		''' </summary>
		Public ReadOnly Property System() As ClassificationBase
			Get
				' A separate flag is needed because Nothing is a valid result for a root that is
				' not a system, and a Nothing check alone would walk the tree again on every read.
				If Not Me._isSystemClassificationHasSearched Then
					Me._poniterToSystem = DirectCast(Me.GetSystem(), ClassificationBase)
					Me._isSystemClassificationHasSearched = True
				End If

				Return Me._poniterToSystem
			End Get
		End Property

		''' <summary>
		''' Gets a value if the classification is a system one. It is if is a SemanticClassificationSystem or
		''' if is a NamedClassificationSystem.
		''' </summary>
		Public ReadOnly Property IsSystem() As Boolean
			Get
				Return (TypeOf Me Is SemanticClassificationSystem OrElse TypeOf Me Is NamedClassificationSystem)
			End Get
		End Property

		''' <summary>
		''' Gets a value if the classification is a member of a system by having a defined system property
		''' which is not nothing.
		''' </summary>
		Public ReadOnly Property IsSystemMember() As Boolean
			Get
				Return Not (Me.System Is Nothing)
			End Get
		End Property

#Region "Children"
		''' <summary>
		''' Gets the children collection of the classification. Children property in Item classes gives access
		''' to the IDs by which children are linked to that element.
		''' </summary>
		Public ReadOnly Property Children As ReadOnlyCollection(Of ClassificationBase)
			Get
				' Each read copies the values into a new list, so the cost is linear in the number
				' of children and the caller can iterate while the dictionary changes. The order
				' follows the dictionary and is not sorted by key.
				Return Me._children.Values.ToList().AsReadOnly()
			End Get
		End Property

		''' <summary>
		''' Gets a value if the classification imidiately has any childern linked to that item.
		''' </summary>
		Public ReadOnly Property HasChildren As Boolean
			Get
				Return Me._children.Count > 0
			End Get
		End Property

		''' <summary>
		''' Gets a value if the classification with the key is an immediate child of the classification.
		''' </summary>
		''' <param name="key">Source key of the classification to be found.</param>
		''' <returns>True if such child exists, othervise false.</returns>
		Public Function IsParentOf(key As String) As Boolean
			Dim classificationKeyValue As Integer

			' A source key that the cube cannot resolve gives False. The cube reference is cleared
			' by Dispose, so this lookup needs an undisposed instance.
			If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

			Return Me.IsParentOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification item is an immediate child of the classification.
		''' </summary>
		''' <param name="item">Classification item to be found.</param>
		''' <returns>True if such child exists, othervise false.</returns>
		Public Function IsParentOf(item As ClassificationBase) As Boolean
			' The item must not be Nothing, because its KeyValue is read directly.
			Return Me.IsParentOfKeyValue(item.KeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key is an immediate child of the classification.
		''' </summary>
		''' <param name="key">ClassificationKey to be found.</param>
		''' <returns>True if such child exists, othervise false.</returns>
		Public Function IsParentOf(key As ClassificationKey) As Boolean
			Return Me.IsParentOfKeyValue(key.Value)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key value is an immediate child of the classification.
		''' </summary>
		Friend Function IsParentOfKeyValue(classificationKeyValue As Integer) As Boolean
			Return Me._children.ContainsKey(classificationKeyValue)
		End Function
#End Region

#Region "Parents"
		''' <summary>
		''' Gets a value if the classification with the key is an ancestor of the classification. It is iterating
		''' from the parent of the current instance until the root instance.
		''' </summary>
		''' <param name="key">Source key of the classification to be found in child to parent direction.</param>
		''' <returns>True if any ancestor with defined key exists, othervise false.</returns>
		Public Function IsDescendantOf(key As String) As Boolean
			Dim classificationKeyValue As Integer

			If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

			Return Me.IsDescendantOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification item is an ancestor of the classification. It is iterating
		''' from the parent of the current instance until the root instance.
		''' </summary>
		''' <param name="item">Classification item to be found in child to parent direction.</param>
		''' <returns>True if any ancestor with defined key exists, othervise false.</returns>
		Public Function IsDescendantOf(item As ClassificationBase) As Boolean
			Return Me.IsDescendantOfKeyValue(item.KeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key is an ancestor of the classification. It is iterating
		''' from the parent of the current instance until the root instance.
		''' </summary>
		''' <param name="key">ClassificationKey to be found in child to parent direction.</param>
		''' <returns>True if any ancestor with defined key exists, othervise false.</returns>
		Public Function IsDescendantOf(key As ClassificationKey) As Boolean
			Return Me.IsDescendantOfKeyValue(key.Value)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key value is an ancestor of the classification.
		''' </summary>
		Friend Function IsDescendantOfKeyValue(classificationKeyValue As Integer) As Boolean
			' Only ancestors are compared, so a node is not a descendant of itself, and a root is
			' a descendant of nothing.
			If Not Me.HasParent Then Return False

			If Me.Parent.KeyValue = classificationKeyValue Then Return True

			Return Me.Parent.IsDescendantOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if there is any parent classification in the related cube.
		''' </summary>
		Public ReadOnly Property HasParent() As Boolean
			Get
				Return Not Me._parent Is Nothing
			End Get
		End Property

		''' <summary>
		''' Gets the parent classification of the classification. When classification
		''' has no parent then Nothing (Null) is returned which identify classification as
		''' a root classification in a cube. Cube can contains more than one roots which are
		''' seperate system classifications at the first level of classification tree.
		''' </summary>
		Public ReadOnly Property Parent() As ClassificationBase
			Get
				Return Me._parent
			End Get
		End Property

		''' <summary>
		''' Gets a value if the classification with the key is the immediate parent of the classification.
		''' </summary>
		''' <param name="key">Source key of the classification to be compared with the parent.</param>
		''' <returns>True if the parent has the defined key, othervise false.</returns>
		Public Function IsChildOf(key As String) As Boolean
			Dim classificationKeyValue As Integer

			If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

			Return Me.IsChildOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification item is the immediate parent of the classification.
		''' </summary>
		''' <param name="item">Classification object to be compared with the parent.</param>
		''' <returns>True if the parent has the key of the item, othervise false.</returns>
		Public Function IsChildOf(item As ClassificationBase) As Boolean
			Return Me.IsChildOfKeyValue(item.KeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key is the immediate parent of the classification.
		''' </summary>
		''' <param name="key">ClassificationKey to be compared with the parent.</param>
		''' <returns>True if the parent has the defined key, othervise false.</returns>
		Public Function IsChildOf(key As ClassificationKey) As Boolean
			Return Me.IsChildOfKeyValue(key.Value)
		End Function

		''' <summary>
		''' Gets a value if the parent of the classification has the key value.
		''' </summary>
		Friend Function IsChildOfKeyValue(classificationKeyValue As Integer) As Boolean
			If Not Me.HasParent Then Return False

			Return Me.Parent.KeyValue = classificationKeyValue
		End Function
#End Region

		''' <summary>
		''' Gets a value if the classification with the key is a descendant of the classification. It is iterating
		''' from the children of the current instance through the whole subtree.
		''' </summary>
		''' <param name="key">Source key of the classification to be found in parent to child direction.</param>
		''' <returns>True if any descendant with defined key exists, othervise false.</returns>
		Public Function IsAncestorOf(key As String) As Boolean
			Dim classificationKeyValue As Integer

			If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

			Return Me.IsAncestorOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification item is a descendant of the classification. It is iterating
		''' from the children of the current instance through the whole subtree.
		''' </summary>
		''' <param name="item">Classification object to be found in parent to child direction.</param>
		''' <returns>True if any descendant with defined key exists, othervise false.</returns>
		Public Function IsAncestorOf(item As ClassificationBase) As Boolean
			Return Me.IsAncestorOfKeyValue(item.KeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key is a descendant of the classification. It is iterating
		''' from the children of the current instance through the whole subtree.
		''' </summary>
		''' <param name="key">ClassificationKey to be found in parent to child direction.</param>
		''' <returns>True if any descendant with defined key exists, othervise false.</returns>
		Public Function IsAncestorOf(key As ClassificationKey) As Boolean
			Return Me.IsAncestorOfKeyValue(key.Value)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key value is a descendant of the classification.
		''' </summary>
		Friend Function IsAncestorOfKeyValue(classificationKeyValue As Integer) As Boolean
			' Direct children are checked first, then each child's subtree, depth first. This node
			' itself is never a match.
			If Me._children.ContainsKey(classificationKeyValue) Then Return True

			For Each item As ClassificationBase In Me.Children
				If item.IsAncestorOfKeyValue(classificationKeyValue) Then Return True
			Next

			Return False
		End Function
#End Region

#Region "Same/Named/Categorized classification by system identification"

		''' <summary>
		''' Gets a value if the classification with the key is a child of the same parent as the classification.
		''' </summary>
		''' <param name="key">Source key of the classification to be found among the children of the parent.</param>
		''' <returns>True if the parent has a child with defined key, othervise false.</returns>
		Public Function IsSiblingOf(key As String) As Boolean
			Dim classificationKeyValue As Integer

			If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

			Return Me.IsSiblingOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification item is a child of the same parent as the classification.
		''' </summary>
		''' <param name="item">Classification object to be found among the children of the parent.</param>
		''' <returns>True if the parent has a child with defined key, othervise false.</returns>
		Public Function IsSiblingOf(item As ClassificationBase) As Boolean
			Return Me.IsSiblingOfKeyValue(item.KeyValue)
		End Function

		''' <summary>
		''' Gets a value if the classification with the key is a child of the same parent as the classification.
		''' </summary>
		''' <param name="key">ClassificationKey to be found among the children of the parent.</param>
		''' <returns>True if the parent has a child with defined key, othervise false.</returns>
		Public Function IsSiblingOf(key As ClassificationKey) As Boolean
			Return Me.IsSiblingOfKeyValue(key.Value)
		End Function

		''' <summary>
		''' Gets a value if the parent of the classification has a child with the key value.
		''' </summary>
		Friend Function IsSiblingOfKeyValue(classificationKeyValue As Integer) As Boolean
			' The parent's child set also contains this node, so a node with a parent counts as
			' its own sibling. A root has no siblings.
			If Not Me.HasParent Then Return False

			Return DirectCast(Me.Parent, ClassificationBase).IsParentOfKeyValue(classificationKeyValue)
		End Function

		''' <summary>
		''' Default property: node("key") answers whether the node is, or descends from, that
		''' classification. An unknown source key gives False.
		''' </summary>
		Default Public ReadOnly Property IsClassifiedAs(key As String) As Boolean
			Get
				Dim classificationKeyValue As Integer

				If Not Me._classificationsCubeReference.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return False

				Return Me.IsClassifiedAsKeyValue(classificationKeyValue)
			End Get
		End Property

		Default Public ReadOnly Property IsClassifiedAs(item As ClassificationBase) As Boolean
			Get
				Return Me.IsClassifiedAsKeyValue(item.KeyValue)
			End Get
		End Property

		Default Public ReadOnly Property IsClassifiedAs(key As ClassificationKey) As Boolean
			Get
				Return Me.IsClassifiedAsKeyValue(key.Value)
			End Get
		End Property

		''' <summary>
		''' Condition is met in case it is same or in case when parent it is classified.
		''' </summary>
		Friend ReadOnly Property IsClassifiedAsKeyValue(classificationKeyValue As Integer) As Boolean
			Get
				' Unlike IsDescendantOfKeyValue, the match includes this node as well as every
				' ancestor up to the top of the tree.
				If Me.KeyValue = classificationKeyValue Then
					Return True
				ElseIf Not Me.HasParent Then
					Return False
				Else
					Return Me.Parent.IsClassifiedAsKeyValue(classificationKeyValue)
				End If
			End Get
		End Property

		''' <summary>
		''' Comparison of two classification is made by key value. 
		''' </summary>
		Public Shared Operator =(left As ClassificationBase, right As ClassificationBase) As Boolean
			' Handles a Nothing left operand. A Nothing right operand reaches Equals, where the
			' TypeOf test returns False.
			If left Is Nothing Then Return right Is Nothing

			Return left.Equals(right)
		End Operator

		''' <summary>
		''' Comparison of two classification is made by key value. 
		''' </summary>
		Public Shared Operator <>(left As ClassificationBase, right As ClassificationBase) As Boolean
			Return Not (left = right)
		End Operator

		Public Overrides Function GetHashCode() As Integer
			' The hash uses the same key as Equals, so equal nodes share a hash value.
			Return Me._key.GetHashCode()
		End Function

		Public Overrides Function Equals(obj As Object) As Boolean
			If TypeOf obj IsNot ClassificationBase Then Return False

			' Equality looks only at the key. Two nodes that are still unkeyed (-1) therefore
			' compare as equal.
			Return Me._key.Equals(CType(obj, ClassificationBase)._key)
		End Function

		Public Function CompareTo(other As ClassificationBase) As Integer Implements IComparable(Of ClassificationBase).CompareTo
			' Ordering is by integer key only, and other must not be Nothing.
			Return Me._key.CompareTo(other._key)
		End Function
#End Region

#Region "IDisposable"

		<EditorBrowsable(EditorBrowsableState.Never)>
		Public ReadOnly Property DebuggerDisplayValue() As String
			Get
				Try
					' With Name "Doors" and SourceKey "D1" this shows "( Doors ) - D1". Any
					' exception is caught and shown as its message, so the debugger display never
					' throws.
					Return String.Format("( {0} ) - {1}", Me.Name, Me.SourceKey)
				Catch ex As Exception
					Return ex.Message
				End Try
			End Get
		End Property

		''' <summary>
		''' Returns a value about the object instance disposition. If is true then object has been disposed.
		''' </summary>
		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return Me._isDisposed
			End Get
		End Property

		''' <summary>
		''' Releases the links of the classification, calls the cleanup of the derived class (DisposeChild()) and
		''' sets the dispose disposition flag -IsDisposed for the current class instance. Next calls do nothing.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			' A second call does nothing. The node is removed from its parent's dictionary, and
			' the children are detached but not disposed; this node's own dictionary is emptied.
			If Not Me.IsDisposed Then
				Me.Unlink()

				For Each child As ClassificationBase In Me.Children
					child._parent = Nothing
					child.InternalCleanCacheValues()
				Next

				Me._children.Clear()
				Me._children = Nothing

				Me._parent = Nothing
				Me._rootPointer = Nothing
				Me._poniterToSystem = Nothing

				Me._metadata = Nothing

				Me._classificationsCubeReference = Nothing

				' Runs before the flag is set, so the derived cleanup still sees IsDisposed as
				' False.
				Me.DisposeChild()

				Me._isDisposed = True
			End If
		End Sub

		Protected MustOverride Sub DisposeChild()
#End Region
	End Class
End Namespace
