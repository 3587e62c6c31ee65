' Models one node in a classification tree that belongs to a cube: each node knows its parent and
' its children, and derives a root and a containing system from that parent chain. Links are made
' only through SetParent and RemoveFromParent, which keep the parent's child dictionary and the
' cached root and system values of the whole moved subtree consistent. The relationship queries
' all reduce to integer key values: the string overloads resolve them through the cube's
' classification lookup. Equality, hashing and ordering use the same integer key, so SetKey must
' run before a node is linked or compared. Dispose unlinks the node in both directions before
' subclass cleanup runs.
Imports Belritro.Simplebim.Developer.Core.DataCube.Math
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Messages
Imports System.Globalization

Namespace Identification
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public MustInherit Class ClassificationBase
        Implements IComparable(Of ClassificationBase), IDisposable
        ''' <summary>
        ''' Integer identity used for equality, ordering and as this node's key in its parent's
        ''' child dictionary; -1 until SetKey is called.
        ''' </summary>
        Private _classificationKeyValue As Integer
        ''' <summary>
        ''' Source key string, kept apart from the integer key and replaceable through Upgrade.
        ''' </summary>
        Private _key As String
        Private _name As String
        Private _description As String
        Private _parent As ClassificationBase
        ''' <summary>
        ''' Children keyed by their integer key as it was when they were added, so a later SetKey on
        ''' a child would stop RemoveFromParent from finding its entry.
        ''' </summary>
        Private _children As Dictionary(Of Integer, ClassificationBase)
        Private _system As ClassificationBase
        ''' <summary>
        ''' Separate flag so that a computed result of Nothing (no system above) is cached too, not
        ''' recomputed on every read.
        ''' </summary>
        Private _systemCalculated As Boolean
        Private _root As ClassificationBase
        ''' <summary>
        ''' Same role as _systemCalculated for the Root cache.
        ''' </summary>
        Private _isRootCalculated As Boolean
        Private _metadata As MetadataCollection
        ''' <summary>
        ''' -1 means no schema; HasSchema tests for values above -1.
        ''' </summary>
        Private _classificationSchemaKeyValue As Integer = -1
        Private _cube As Cube
        Private _disposed As Boolean

        ''' <summary>
        ''' Called at the end of Dispose, after the base has released its links, so subclasses can
        ''' release their own state.
        ''' </summary>
        Protected MustOverride Sub DisposeChild()

        ''' <summary>
        ''' Instantiates a new classification
        ''' </summary>
        Protected Sub New(sourceKeyValue As String, name As String, description As String, cube As Cube)

            'backing variables
            _key = sourceKeyValue
            ' The integer key starts at -1 and the node has no parent or children until SetKey and
            ' SetParent are called.
            _name = name
            _description = description
            _classificationKeyValue = -1
            _parent = Nothing

            _children = New Dictionary(Of Integer, ClassificationBase)

            'set the initial system flag
            _system = Nothing
            _root = Nothing

            'instantiate the metadata collection for this classification
            _metadata = New MetadataCollection

            _cube = cube

        End Sub

        Public ReadOnly Property Key As ClassificationKey
            Get
                ' A new ClassificationKey wrapper is built on each read, from the current integer
                ' key.
                Return New ClassificationKey(_classificationKeyValue)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' No longer used. Instead renaming is done strictly within <see cref="ClassificationSystems.RenameClassificationSystem(String, String)"/>
        ''' </summary>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Friend Sub SetName(name As String)
            _name = Me.Name
        End Sub

        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property SourceKey As String
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' Replaces the source key, moves the node under a new parent when one is given, and for
        ''' semantic classifications also replaces the source. A Nothing parent or source leaves
        ''' that part as it was.
        ''' </summary>
        Public Sub Upgrade(key As String, parent As ClassificationBase, source As IdentificationSource)
            _key = key

            'if it's not set, don't overwrite it
            If parent IsNot Nothing Then
                ' Detaching first takes this node out of the old parent's dictionary, so the
                ' SetParent that follows does not hit its early return for an unchanged parent.
                RemoveFromParent()
                SetParent(parent)
            End If

            If source IsNot Nothing Then
                If TypeOf Me Is SemanticClassification Then
                    DirectCast(Me, SemanticClassification).SetSource(source)
                End If
            End If

        End Sub

        Public ReadOnly Property HasSchema As Boolean
            Get
                Return _classificationSchemaKeyValue > -1
            End Get
        End Property

        Public Property SchemaKey As IdentificationSchemaKey
            Get
                Return New IdentificationSchemaKey(_classificationSchemaKeyValue)
            End Get
            Set(value As IdentificationSchemaKey)
                ' Any invalid key is normalised to -1, so HasSchema and Schema treat it as no
                ' schema.
                If Not value.IsValid Then
                    _classificationSchemaKeyValue = -1
                Else
                    _classificationSchemaKeyValue = value.Value
                End If

            End Set
        End Property

        Public ReadOnly Property Schema As IdentificationSchema
            Get
                'if we have a schema specified, then get it
                If HasSchema AndAlso _classificationSchemaKeyValue <> -1 Then
                    ' The schema is resolved from the cube on every read; nothing is cached here.
                    Return _cube.IdentificationSchemas.Item(New IdentificationSchemaKey(_classificationSchemaKeyValue))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Shares the debugger text, so a formatting failure yields the exception message
            ' instead of throwing.
            Return DebuggerDisplayValue
        End Function

#Region "Parent"

        Private Sub RemoveFromParent()
            If _parent IsNot Nothing Then
                ' Removal uses the current integer key, which must match the key the entry was
                ' added under.
                _parent._children.Remove(GetKey)

                'wipe out the parent reference
                _parent = Nothing

                ' The node is now a root of its own subtree, so every cached root and system below
                ' it is stale.
                RebirthFromStorage()

            End If
        End Sub

        ''' <summary>
        ''' Clears cached Root and System on this node and recursively on all descendants, because
        ''' both are derived from the ancestor chain and change whenever any ancestor is moved.
        ''' </summary>
        Private Sub RebirthFromStorage()
            _systemCalculated = False
            _system = Nothing
            _isRootCalculated = False
            _root = Nothing

            ' Children returns a snapshot list, so the walk is not affected by changes to the
            ' dictionary.
            For Each child As ClassificationBase In Children
                child.RebirthFromStorage()
            Next
        End Sub

        ''' <summary>
        ''' Passing Nothing detaches the node. Otherwise it links to the new parent unless that
        ''' parent already has the same key as the current one.
        ''' </summary>
        Friend Sub SetParent(parent As ClassificationBase)

            If parent Is Nothing Then
                'if there was a previous parent, remove it
                RemoveFromParent()
            Else
                ' The overloaded = compares integer keys, so a different object with the same key
                ' also counts as the current parent.
                If _parent IsNot Nothing AndAlso _parent = parent Then
                    Return
                End If

                _parent = parent

                ' Dictionary.Add throws if the parent already holds a child with this key. The old
                ' parent's dictionary is not touched on this branch.
                _parent._children.Add(GetKey, Me)

                ' Caches are reset only after the link exists, so the next read of Root or System
                ' walks the new chain.
                RebirthFromStorage()
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Should run before SetParent, because the child dictionary entry and equality both depend
        ''' on this value.
        ''' </summary>
        Friend Sub SetKey(value As Integer)
            _classificationKeyValue = value
        End Sub

        Friend ReadOnly Property GetKey As Integer 'so it doesn't show inaccessible property GetKey
            Get
                Return _classificationKeyValue
            End Get
        End Property

        ''' <summary>
        ''' Checks this node, then follows the parent chain upward, so it finds this node or one of
        ''' its ancestors, never a descendant.
        ''' </summary>
        Friend Function FindChildByKey(classificationKeyValue As Integer, ByRef found As ClassificationBase) As Boolean

            If Me.GetKey = classificationKeyValue Then
                'this is the one
                found = Me

                Return True
            End If

            'this one's not it, let's see if we have any children to process
            If Not HasParent Then

                'none, didn't find it
                Return False

            End If

            'let's see if our family has it
            Return Parent.FindChildByKey(classificationKeyValue, found)

        End Function

        ''' <summary>
        ''' Same upward search as FindChildByKey but it skips this node and starts at the parent.
        ''' </summary>
        Friend Function FindParentByKey(classificationKeyValue As Integer, ByRef found As ClassificationBase) As Boolean

            If Not HasParent Then

                'none, didn't find it
                Return False

            End If

            'let's see if our family has it
            Return Parent.FindChildByKey(classificationKeyValue, found)

        End Function

        ''' <summary>
        ''' Values -2 and below are normalised to -1; -1 and all non-negative values are stored as
        ''' they are.
        ''' </summary>
        Friend Sub SetSchemaKey(value As Integer)
            Select Case value
                Case Is <= -2
                    _classificationSchemaKeyValue = -1
                Case Else
                    _classificationSchemaKeyValue = value
            End Select

        End Sub

        Public ReadOnly Property Metadata As MetadataCollection
            Get
                Return _metadata
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh collection and returns it read-only, so callers cannot change the node's
        ''' own metadata through it.
        ''' </summary>
        Public Function GetInheritedMetadata() As MetadataReadonlyCollection
            Dim mdc As New MetadataCollection

            GetInheritedMetadata(mdc)

            Return mdc.AsReadOnly
        End Function

        ''' <summary>
        ''' Recurses to the top ancestor first and then applies each level's items on the way back
        ''' down, so values from nodes closer to this one are set last. For example, Color set to
        ''' Red on the root and Blue on this node ends as Blue.
        ''' </summary>
        Private Sub GetInheritedMetadata(ByVal mdc As MetadataCollection)
            If HasParent Then
                Parent.GetInheritedMetadata(mdc)
            End If

            For Each item As MetadataItem In Me.Metadata.Items
                mdc.SetItem(item.Key, item.Value)
            Next

        End Sub

        Public ReadOnly Property IsRoot As Boolean
            Get
                Return _parent Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Computed on first read and cached until the node gets another parent.
        ''' </summary>
        Public ReadOnly Property Root As ClassificationBase
            Get
                ' The cached value holds until RebirthFromStorage clears it on a change of parent.
                If Not _isRootCalculated Then
                    _root = FindTheRoot()
                    _isRootCalculated = True
                End If

                Return _root
            End Get
        End Property

        ''' <summary>
        ''' Stops at the first node whose parent is a system, or at the top node. In a chain S
        ''' (system) &gt; A &gt; B, B's parent A is not a system, so it recurses to A, whose parent
        ''' S is, and returns A. S itself has no parent and returns S.
        ''' </summary>
        Private Function FindTheRoot() As ClassificationBase

            'if this is the root node, then return the node
            If Me.IsRoot Then
                Return Me
            End If

            'the children of a system are roots
            If _parent.IsSystem Then
                Return Me
            End If

            'look for the parent
            Return _parent.FindTheRoot

        End Function

        Public ReadOnly Property System As ClassificationBase
            Get

                ' Nothing is a valid cached result, meaning no system lies on the parent chain.
                If _systemCalculated Then
                    Return _system
                End If

                _system = FindTheSystemMember()
                _systemCalculated = True

                Return _system

            End Get
        End Property

        Public ReadOnly Property IsSystem As Boolean
            Get
                ' Only the two system types count. Being under a system is reported by
                ' IsSystemMember.
                Return TypeOf Me Is SemanticClassificationSystem OrElse TypeOf Me Is NamedClassificationSystem
            End Get
        End Property

        Public ReadOnly Property IsSystemMember As Boolean
            Get
                ' True for a system node itself as well, since FindTheSystemMember returns the
                ' node when it is a system.
                Return Me.System IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Finds a System node -- keeps looking until we run out of legs
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function FindTheSystemMember() As ClassificationBase

            'if this is a system node, then return the node
            If TypeOf Me Is SemanticClassificationSystem Then
                Return Me
            End If

            If TypeOf Me Is NamedClassificationSystem Then
                Return Me
            End If

            'if we have no system, then look for one
            If _parent Is Nothing Then
                'this is a dead end
                Return Nothing
            Else
                Return _parent.FindTheSystemMember
            End If

        End Function

        Public ReadOnly Property Children As ReadOnlyCollection(Of ClassificationBase)
            Get
                ' A new list is copied on each read, so callers may iterate while nodes are being
                ' linked or unlinked.
                Return _children.Values.ToList.AsReadOnly
            End Get
        End Property

        Public ReadOnly Property HasChildren As Boolean
            Get
                Return _children.Count > 0
            End Get
        End Property

#Region "Classification Override Methods: IsParentOf, IsDescendantOf, IsChildOf, IsAncestorOf, IsSiblingOf"

#Region "Relationship Methods"

#Region "Parent Of"

        Public Overloads Function IsParentOf(key As String) As Boolean
            Dim keyValue As Integer

            ' An unknown string key yields False, not an error.
            If (_cube.Classifications.TryGetKeyValue(key, keyValue)) Then
                Return IsParentOfByKeyValue(keyValue)
            End If

            Return False
        End Function

        Public Overloads Function IsParentOf(item As ClassificationBase) As Boolean
            Return IsParentOfByKeyValue(item.GetKey)
        End Function

        Public Overloads Function IsParentOf(key As ClassificationKey) As Boolean
            Return IsParentOfByKeyValue(key.Value)
        End Function

        Friend Overloads Function IsParentOfByKeyValue(classificationKeyValue As Integer) As Boolean
            ' Direct children only; grandchildren are handled by IsAncestorOfByKeyValue.
            Return _children.ContainsKey(classificationKeyValue)
        End Function

#End Region

#Region "Descendent Of"

        Public Overloads Function IsDescendantOf(key As String) As Boolean
            Dim keyValue As Integer

            If (_cube.Classifications.TryGetKeyValue(key, keyValue)) Then
                Return IsDescendantOfByKeyValue(keyValue)
            End If

            Return False
        End Function

        Public Overloads Function IsDescendantOf(item As ClassificationBase) As Boolean
            Return IsDescendantOfByKeyValue(item.GetKey)
        End Function

        Public Overloads Function IsDescendantOf(key As ClassificationKey) As Boolean
            Return IsDescendantOfByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Walks up the parent chain comparing each ancestor's key, so it is True for a parent,
        ''' grandparent and so on, and False for the node itself.
        ''' </summary>
        Friend Overloads Function IsDescendantOfByKeyValue(classificationKeyValue As Integer) As Boolean
            Dim found As Boolean

            If Not Me.HasParent Then
                'we have no parents, so obviously we can't be a descendant
                Return False

            Else
                If Me.Parent.GetKey = classificationKeyValue Then
                    'direct ancestor
                    found = True

                Else
                    found = Me.Parent.IsDescendantOfByKeyValue(classificationKeyValue)

                End If
            End If

            Return found

        End Function

#End Region

        Public ReadOnly Property HasParent As Boolean
            Get
                Return _parent IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Parent As ClassificationBase
            Get
                Return _parent
            End Get
        End Property

#Region "Child Of"

        Public Overloads Function IsChildOf(key As String) As Boolean
            Dim keyValue As Integer

            If _cube.Classifications.TryGetKeyValue(key, keyValue) Then
                Return IsChildOfByKeyValue(keyValue)
            End If

            Return False
        End Function

        Public Overloads Function IsChildOf(item As ClassificationBase) As Boolean
            Return IsChildOfByKeyValue(item.GetKey)
        End Function

        Public Overloads Function IsChildOf(key As ClassificationKey) As Boolean
            Return IsChildOfByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Compares only the immediate parent's key; deeper ancestors are covered by
        ''' IsDescendantOf.
        ''' </summary>
        Friend Overloads Function IsChildOfByKeyValue(classificationKeyValue As Integer) As Boolean
            Dim compare As Boolean

            If Not Me.HasParent Then
                'we have no parents, so obviously we can't be a child
                compare = False

            Else
                compare = Me.Parent.GetKey = classificationKeyValue

            End If

            Return compare

        End Function

#End Region

#Region "Ancestor Of"

        Public Overloads Function IsAncestorOf(key As String) As Boolean

            Dim keyValue As Integer

            If _cube.Classifications.TryGetKeyValue(key, keyValue) Then
                Return IsAncestorOfByKeyValue(keyValue)
            End If

            Return False
        End Function

        Public Overloads Function IsAncestorOf(item As ClassificationBase) As Boolean
            Return IsAncestorOfByKeyValue(item.GetKey)
        End Function

        Public Overloads Function IsAncestorOf(key As ClassificationKey) As Boolean
            Return IsAncestorOfByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Depth-first search of the whole subtree below this node. Each level checks its own
        ''' dictionary before recursing, so a direct child is found without any recursion.
        ''' </summary>
        Friend Overloads Function IsAncestorOfByKeyValue(classificationKeyValue As Integer) As Boolean

            'we're an ancestor if one of our children is what you've asked for
            If _children.ContainsKey(classificationKeyValue) Then
                'well, that was easy
                Return True
            End If

            'let's iterate through our children asking the same question
            For Each child In Me.Children
                If child.IsAncestorOfByKeyValue(classificationKeyValue) Then
                    Return True
                End If
            Next

            Return False

        End Function

#End Region

#Region "Sibling Of"

        Public Overloads Function IsSiblingOf(key As String) As Boolean

            Dim keyValue As Integer

            If _cube.Classifications.TryGetKeyValue(key, keyValue) Then
                Return IsSiblingOfByKeyValue(keyValue)
            End If

            Return False

        End Function

        Public Overloads Function IsSiblingOf(item As ClassificationBase) As Boolean
            Return IsSiblingOfByKeyValue(item.GetKey)
        End Function

        Public Overloads Function IsSiblingOf(key As ClassificationKey) As Boolean
            Return IsSiblingOfByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' The parent's child dictionary also holds this node, so asking about this node's own key
        ''' returns True as well.
        ''' </summary>
        Friend Overloads Function IsSiblingOfByKeyValue(classificationKeyValue As Integer) As Boolean

            'if our parent knows 
            If Not HasParent Then
                Return False
            End If

            Return Parent.IsParentOfByKeyValue(classificationKeyValue)

        End Function

#End Region

#End Region

        ''' <summary>
        ''' Retrieves the classification for the specified identifier
        ''' </summary>
        Default Public ReadOnly Property IsClassifiedAs(key As String) As Boolean
            Get

                Dim keyValue As Integer

                If _cube.Classifications.TryGetKeyValue(key, keyValue) Then
                    Return IsClassifiedAsByKeyValue(keyValue)
                End If

                Return False

            End Get
        End Property

        Default Public ReadOnly Property IsClassifiedAs(item As ClassificationBase) As Boolean
            Get
                Return IsClassifiedAsByKeyValue(item.GetKey)
            End Get
        End Property

        Default Public ReadOnly Property IsClassifiedAs(key As ClassificationKey) As Boolean
            Get
                Return IsClassifiedAsByKeyValue(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' True when the key is this node or any of its ancestors: for S &gt; A &gt; B, B is
        ''' classified as B, A and S but not as a child of B.
        ''' </summary>
        Friend ReadOnly Property IsClassifiedAsByKeyValue(classificationKeyValue As Integer) As Boolean
            Get
                'this is shopping -- is this item what they are shopping for?
                If Me.GetKey = classificationKeyValue Then
                    Return True
                End If

                'if we have no parents, then we are a dead end
                If Not Me.HasParent Then
                    Return False

                End If

                Return _parent.IsClassifiedAsByKeyValue(classificationKeyValue)

            End Get
        End Property

#End Region

        ''' <summary>
        ''' Handles Nothing on either side. Two Nothing values are equal, and otherwise the integer
        ''' keys decide through Equals.
        ''' </summary>
        Public Shared Operator =(left As ClassificationBase, right As ClassificationBase) As Boolean
            If left IsNot Nothing Then
                Return left.Equals(right)
            Else
                Return right Is Nothing
            End If
        End Operator

        Public Shared Operator <>(left As ClassificationBase, right As ClassificationBase) As Boolean
            Return Not (left = right)
        End Operator

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the same integer key that Equals compares, so equal nodes hash alike.
            ' Changing the key with SetKey while the node sits in a hashed collection would break
            ' lookups there.
            Return _classificationKeyValue.GetHashCode()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Any non-classification object, including Nothing, is unequal. Two nodes that have
            ' not been given keys both hold -1 and therefore compare equal.
            If TypeOf (obj) Is ClassificationBase Then
                Return Me._classificationKeyValue.Equals(DirectCast(obj, ClassificationBase)._classificationKeyValue)
            End If

            Return False
        End Function

        Public Function CompareTo(other As ClassificationBase) As Integer Implements IComparable(Of ClassificationBase).CompareTo
            ' Orders nodes by their integer key alone, ignoring name and position in the tree.
            Return Me._classificationKeyValue.CompareTo(other._classificationKeyValue)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Try
                    ' Any formatting failure is turned into the exception's message, so the
                    ' debugger display never throws.
                    Return String.Format(CultureInfo.CurrentCulture, My.Resources.Classification_Tostring, Me.Name, Me.SourceKey)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#Region "Disposable"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second Dispose call does nothing because of this flag.
            If Not IsDisposed Then
                ' Detaching from the parent first also clears the cached root and system of this
                ' subtree before the references are dropped.
                RemoveFromParent()
                ' Each child is only detached and becomes a root of its own subtree; the children
                ' are not disposed.
                For Each child As ClassificationBase In Children
                    child.RemoveFromParent()
                Next
                _children.Clear()
                _children = Nothing

                _parent = Nothing
                _root = Nothing
                _system = Nothing

                _metadata = Nothing
                _cube = Nothing

                ' Subclass cleanup runs after the base links are gone, so it must not rely on the
                ' parent, children, metadata or cube.
                DisposeChild()

                _disposed = True
            End If
        End Sub

#End Region

    End Class
End Namespace
