' Holds one level of a hierarchical settings tree. Each node has a key, a parent link, a keyed
' collection of child nodes and a keyed collection of typed values, and it reaches deeper nodes
' through delimiter-separated paths. TryGetNode resolves a path without changing anything, while
' GetOrAddNode creates missing nodes on the way. A value name may carry its own path prefix, which
' TryGetValuesNodeByName or GetOrAddValuesNodeByName splits off before the typed SetOrAddValue,
' TryGet and Get methods touch the values dictionary. Nodes are written to a BinaryWriter as key,
' values and children in that order, and the BinaryReader constructor reads the same layout back;
' MergeContentTo and MergeToNode copy content between nodes and trees.
Imports System.IO

Namespace Settings

''' <summary>
''' Settings node.
''' Acts as a container for settings values.
''' </summary>
<DebuggerDisplay("{DebuggerDisplayValue}")>
Public Class SettingsNode
#Region "Private field"

    ''' <summary>
    ''' Separates the node keys in a path.
    ''' </summary>
    Friend Const DELIMITER As String = ApplicationSettings.NodeKeySeparator

    ''' <summary>
    ''' Path of a root node that names the root itself.
    ''' </summary>
    Friend Const VALUES_NODE As String = "VALUES"

    ''' <summary>
    ''' Nodes key
    ''' </summary>
    Private _key As String

    ''' <summary>
    ''' Node's parent node
    ''' </summary>
    Private _parent As SettingsNode

    ''' <summary>
    ''' Node's collection of child nodes
    ''' </summary>
    Private _nodes As SettingsNodeCollection

    ''' <summary>
    ''' Node's collection of values
    ''' </summary>
    Private _values As SettingsValueCollection

    ''' <summary>
    ''' Custom data
    ''' </summary>
    Private _location As Object

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the Node object
    ''' </summary>
    ''' <param name="key">Name of the node</param>
    ''' <param name="parent">Reference to the parent ndoe</param>
    Friend Sub New(key As String, parent As SettingsNode)
        ' Only fills the key, the parent link and two empty collections. The new node is not
        ' placed into the parent's child collection here, so whoever creates it has to do that.
        Initialize(key, parent)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the Node object and reads its values and child nodes from the stream
    ''' </summary>
    ''' <param name="key">Name of the node</param>
    ''' <param name="parent">Reference to the parent ndoe</param>
    ''' <param name="reader">Stream reader</param>
    Friend Sub New(key As String, parent As SettingsNode, reader As BinaryReader)
        Dim count As Integer

        ' The read order must match WriteToStream after its key: first the value block, then an
        ' Int32 child count, then each child. WriteToStream writes the key first, but it is not
        ' read here, so the caller has already consumed it and passes it in as key.
        Initialize(key, parent)
        AddValuesFromStream(reader)

        ' A count of zero or less runs the loop no times and leaves this node as a leaf.
        count = reader.ReadInt32()
        For i As Integer = 1 To count
            ' Each child is read into this node's own collection, so the subtree is rebuilt
            ' depth-first in the order WriteToStream wrote it.
            Nodes.AddNodeFromStream(reader)
        Next
    End Sub

    ''' <summary>
    ''' Shared by both constructors. The collections get Me as their owner, and they exist before
    ''' any stream data is added to them.
    ''' </summary>
    Private Sub Initialize(key As String, parent As SettingsNode)
        _key = key
        _parent = parent
        _nodes = New SettingsNodeCollection(Me)
        _values = New SettingsValueCollection(Me)
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Clears nodes content
    ''' </summary>
    Public Sub Clear()
        ' Empties values and child nodes but keeps Key, Parent and Location, so the node stays
        ' where it is in the tree.
        _values.Clear()
        _nodes.Clear()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nodes key (name)
    ''' </summary>
    ''' <value>Node name</value>
    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Changes only the stored key. Path is rebuilt from the keys on every read, so this node's
    ''' Path and the paths of all its descendants reflect the new key at once.
    ''' </summary>
    Protected Sub SetKeyInternal(value As String)
        _key = value
    End Sub

    ''' <summary>
    ''' Node path
    ''' </summary>
    Public Overridable ReadOnly Property Path As String
        Get
            ' Computed on every read by walking up the parents, so the cost grows with depth.
            ' Example: node B under A under root R yields R, DELIMITER, A, DELIMITER, B joined in
            ' that order. A root yields its Key alone.
            Dim text As String
            Dim fullPath As String = String.Empty

            If IsRoot Then
                text = Key
            Else
                GetFullPath(fullPath)
                text = fullPath
            End If

            Return text
        End Get
    End Property

    ''' <summary>
    ''' Prepends this node's segment to the text built so far, then recurses into the parent, so the
    ''' segments end up root-first. A non-root node adds DELIMITER before its key. The root adds
    ''' only its key, and the recursion stops there, so the parent chain has to end at a node whose
    ''' IsRoot is True.
    ''' </summary>
    Private Sub GetFullPath(ByRef path As String)
        If IsRoot Then
            path = $"{Key}{path}"
        Else
            path = $"{DELIMITER}{Key}{path}"
            Parent.GetFullPath(path)
        End If
    End Sub

    ''' <summary>
    ''' Reference to the parent node
    ''' </summary>
    ''' <value>Parent node</value>
    Public ReadOnly Property Parent As SettingsNode
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Returns true if node is empty
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' Location is not part of this test, so a node that holds only a Location object still
            ' counts as empty.
            Return _values.Count = 0 AndAlso _nodes.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Overridable so that a derived type can mark a top node. When it is True, Path returns Key
    ''' alone, GetFullPath stops there, and TryGetNode accepts the VALUES_NODE prefix.
    ''' </summary>
    Public Overridable ReadOnly Property IsRoot As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' User defined object that can be associated with SettingsNode object
    ''' </summary>
    ''' <value>User defined object</value>
    Public Property Location As Object
        Get
            ' Held only in memory. WriteToStream does not write it and MergeContentTo does not
            ' copy it, so it is lost on save and missing from merged or standalone copies.
            Return _location
        End Get
        Set(value As Object)
            _location = value
        End Set
    End Property

    ''' <summary>
    ''' Reference to the child nodes collection
    ''' </summary>
    ''' <value>Nodes collection</value>
    Public ReadOnly Property Nodes As SettingsNodeCollection
        Get
            Return _nodes
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the child node found at the given path.
    ''' </summary>
    ''' <param name="path">Path to the settings node to find</param>
    Public Function TryGetNode(path As String, ByRef node As SettingsNode) As Boolean
        Dim retval As Boolean
        Dim _path As String() = Nothing, _result As SettingsNode = Nothing, child As SettingsNode = Nothing, len As Integer, i As Integer

        ' The While True block runs once. Exit While acts as an early jump to the single Return,
        ' and every branch ends with it; the value methods below use the same pattern.
        While True
            ' A null, empty or whitespace path throws instead of returning False. The value
            ' methods check for a blank path first and use this node directly, so they never reach
            ' this throw with one.
            If String.IsNullOrWhiteSpace(path) Then
                Throw New ArgumentException("", NameOf(path))
            End If

            ' Only a root accepts the VALUES_NODE name. The name alone, in any letter case, means
            ' the root itself. A VALUES_NODE-plus-delimiter prefix is stripped, and the rest
            ' resolves from the root. Example: VALUES_NODE + DELIMITER + A becomes A.
            If IsRoot Then
                If path.Equals(VALUES_NODE, StringComparison.OrdinalIgnoreCase) Then
                    node = Me
                    retval = True
                    Exit While
                ElseIf path.StartsWith($"{VALUES_NODE}{DELIMITER}", StringComparison.OrdinalIgnoreCase) Then
                    path = path.Substring(VALUES_NODE.Length + DELIMITER.Length)

                    ' A path that is only the prefix, with nothing after it, also resolves to the
                    ' root.
                    If String.IsNullOrWhiteSpace(path) Then
                        node = Me
                        retval = True
                        Exit While
                    End If
                End If
            End If

            ' A single segment is looked up only among this node's direct children; no deeper
            ' search is made.
            If path.Contains($"{DELIMITER}") = False Then
                retval = _nodes.TryGetValue(path, node)
                Exit While
            End If

            ' Split treats each character of DELIMITER as a separator. Each segment is then
            ' resolved by a recursive single-segment TryGetNode on the node reached so far. An
            ' empty segment, as from a doubled, leading or trailing separator, therefore throws in
            ' that call instead of returning False.
            _path = path.Split(CType(DELIMITER, Char()))
            len = _path.Length
            i = 0
            _result = Me

            While True
                ' Every segment matched. Example: segments A and B give A at i = 0 and B under A
                ' at i = 1. At i = 2, which equals len, B is returned.
                If len <= i Then
                    node = _result
                    retval = True
                    Exit While
                End If

                ' The walk stops at the first segment with no matching child. The lookup wrote
                ' into child, so the caller's node argument is not assigned on this path.
                If _result.TryGetNode(_path(i), child) = False Then
                    retval = False
                    Exit While
                End If

                _result = child
                i += 1
            End While

            Exit While
        End While

        Return retval
    End Function

    ''' <summary>
    ''' Remove node based on path value
    ''' </summary>
    ''' <param name="path">Path to the settings node to remove</param>
    ''' <returns>True if removed, false otherwise.</returns>
    Public Function RemoveNode(path As String) As Boolean
        ' Uses TryGetNode, so its rules apply: a blank path throws and, on a root, the VALUES_NODE
        ' prefix is accepted. The node found is then removed by key from its own parent's
        ' collection, which works at any depth below this node.
        Dim retval As Boolean
        Dim nodeToRemove As SettingsNode = Nothing

        While True
            ' A path that does not resolve removes nothing and returns False.
            If TryGetNode(path, nodeToRemove) = False Then
                retval = False
                Exit While
            End If

            retval = nodeToRemove.Parent.Nodes.Remove(nodeToRemove.Key)
            Exit While
        End While

        Return retval
    End Function

    ''' <summary>
    ''' Returns a reference to the child node if such exists(or creates it).
    ''' </summary>
    ''' <param name="path">Path to the settings for wich final node is to be found or created</param>
    ''' <returns>Node object based on the path</returns>
    Public Function GetOrAddNode(path As String) As SettingsNode
        ' Unlike TryGetNode, this creates each missing segment on the way down and gives no
        ' special meaning to VALUES_NODE, so the path is always taken relative to this node.
        Dim retval As SettingsNode

        ' Whitespace raises ArgumentNullException here just as null does.
        If String.IsNullOrWhiteSpace(path) Then
            Throw New ArgumentNullException(NameOf(path), "")
        End If

        If path.Contains($"{DELIMITER}") = False Then
            retval = Nodes.GetOrAdd(path)
        Else
            ' Splits on each DELIMITER character, as TryGetNode does. Example: with only A
            ' present, A + DELIMITER + B + DELIMITER + C keeps A, adds B under A, adds C under B,
            ' and returns C.
            Dim keys As String() = path.Split(CType(DELIMITER, Char()))
            Dim len As Integer = keys.Length
            Dim i = 0
            Dim result = Me

            While True
                If len <= i Then
                    retval = result
                    Exit While
                End If

                ' Each segment goes through Nodes.GetOrAdd on the node reached so far, so later
                ' segments are placed under earlier ones.
                result = result.Nodes.GetOrAdd(keys(i))
                i += 1
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Collection of values
    ''' </summary>
    ''' <value>Values collectiona</value>
    Public ReadOnly Property Values As SettingsValueCollection
        Get
            Return _values
        End Get
    End Property

    ''' <summary>
    ''' Remove value from node
    ''' </summary>
    ''' <param name="name">Name of the setting value to remove</param>
    Public Function RemoveValue(name As String) As Boolean
        ' An empty path means the name is resolved from this node, but the name may still carry a
        ' path prefix of its own.
        Return RemoveValue(String.Empty, name)
    End Function

    ''' <summary>
    ''' Remove value based on path value
    ''' </summary>
    Public Function RemoveValue(path As String, name As String) As Boolean
        ' Removal never creates nodes. A missing path, or a missing prefix inside name, returns
        ' False before any value is touched.
        Dim retval As Boolean
        Dim key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            ElseIf TryGetNode(path, n) = False Then
                retval = False
                Exit While
            End If

            ' n is both the receiver and the ByRef output. The receiver is evaluated before the
            ' call, so afterwards n is the node that owns the value and key is the name's last
            ' segment. Example: name A + DELIMITER + x on node N gives key x on N's child A.
            If n.TryGetValuesNodeByName(name, key, n) = False Then
                retval = False
                Exit While
            End If

            ' Returns what the values collection reports, so a key that is not present also yields
            ' False.
            retval = n.Values.Remove(key)
            Exit While
        End While

        Return retval
    End Function

    ''' <summary>
    ''' The name-only overloads pass an empty path, so the name is resolved from this node and only
    ''' its own prefix, if any, is followed.
    ''' </summary>
    Public Function SetOrAddValue(name As String, value As String) As SettingsStringValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    Public Function SetOrAddValue(name As String, value As String, encryption As EncryptionType) As SettingsStringValue
        Return SetOrAddValue(String.Empty, name, value, encryption)
    End Function

    ''' <summary>
    ''' Without an explicit encryption type, AES is used. Because the update below reassigns
    ''' Encryption, calling this also switches an existing string value to AES.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As String) As SettingsStringValue
        Return SetOrAddValue(path, name, value, EncryptionType.AES)
    End Function

    ''' <summary>
    ''' Sets value or creates a new one
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As String, encryption As EncryptionType) As SettingsStringValue
        ' Every SetOrAddValue overload below takes these steps. It resolves or creates the node
        ' from path, then splits name with GetOrAddValuesNodeByName, which also creates nodes for
        ' a prefix inside name. A stored value of the same class is updated in place and returned,
        ' so references that callers already hold see the change. A stored value of another class
        ' under the same key is dropped, and a new one of the requested class takes its place.
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsStringValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                ' Missing nodes along the path are created here, unlike in the TryGet and Remove
                ' methods, which return False instead.
                n = GetOrAddNode(path)
            End If

            ' key gets only the last segment of name, and a newly created value object is built
            ' with that key rather than with the full name.
            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                ' The value and the encryption type are both reassigned, so an update can change
                ' how an existing entry is encrypted.
                If TypeOf tempValue Is SettingsStringValue Then
                    result = DirectCast(tempValue, SettingsStringValue)
                    result.Value = value
                    result.Encryption = encryption
                Else
                    ' Removing first lets the Add below reuse the key without a duplicate-key
                    ' exception from the dictionary.
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            ' Reached when nothing was stored under the key, or when a value of another class was
            ' just removed.
            If result Is Nothing Then
                result = New SettingsStringValue(key, value, encryption)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    ''' <summary>
    ''' Set value in current node
    ''' </summary>
    Public Function SetOrAddValue(name As String, value As IEnumerable(Of String)) As SettingsStringListValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Set value in current node
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As IEnumerable(Of String)) As SettingsStringListValue
        ' This overload and the integer-list one skip the While True wrapper but take the same
        ' steps as the string overload.
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsStringListValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing
        If String.IsNullOrWhiteSpace(name) Then
            Throw New ArgumentNullException(NameOf(name), "")
        End If

        If String.IsNullOrWhiteSpace(path) Then
            n = Me
        Else
            n = GetOrAddNode(path)
        End If

        n.GetOrAddValuesNodeByName(name, key, n)

        If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
            If TypeOf tempValue Is SettingsStringListValue Then
                result = DirectCast(tempValue, SettingsStringListValue)
                ' List values are replaced through SetValue with the whole sequence rather than
                ' through a Value property.
                result.SetValue(value)
            Else
                n.Values.BaseDictionary.Remove(key)
            End If
        End If

        If result Is Nothing Then
            result = New SettingsStringListValue(key, value)
            n.Values.BaseDictionary.Add(key, result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Set integer value.
    ''' </summary>
    Public Function SetOrAddValue(name As String, value As Integer) As SettingsIntegerValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Set integer value.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Integer) As SettingsIntegerValue
        ' Same steps as the string overload, without an encryption type. Example: if the key holds
        ' a SettingsDoubleValue, calling this with 3 drops it and stores a new
        ' SettingsIntegerValue holding 3.
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsIntegerValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsIntegerValue Then
                    result = DirectCast(tempValue, SettingsIntegerValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsIntegerValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As IEnumerable(Of Integer)) As SettingsIntegerListValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    Public Function SetOrAddValue(path As String, name As String, value As IEnumerable(Of Integer)) As SettingsIntegerListValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsIntegerListValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing
        If String.IsNullOrWhiteSpace(name) Then
            Throw New ArgumentNullException(NameOf(name), "")
        End If

        If String.IsNullOrWhiteSpace(path) Then
            n = Me
        Else
            n = GetOrAddNode(path)
        End If

        n.GetOrAddValuesNodeByName(name, key, n)

        If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
            If TypeOf tempValue Is SettingsIntegerListValue Then
                result = DirectCast(tempValue, SettingsIntegerListValue)
                ' The stored integer list object is kept, and only its contents are set from
                ' value.
                result.SetValue(value)
            Else
                n.Values.BaseDictionary.Remove(key)
            End If
        End If

        If result Is Nothing Then
            result = New SettingsIntegerListValue(key, value)
            n.Values.BaseDictionary.Add(key, result)
        End If

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Double) As SettingsDoubleValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' A stored SettingsIntegerValue under the same name is not converted. It is removed and
    ''' replaced by a new SettingsDoubleValue.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Double) As SettingsDoubleValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsDoubleValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsDoubleValue Then
                    result = DirectCast(tempValue, SettingsDoubleValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsDoubleValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Boolean) As SettingsBooleanValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps for Boolean. Example: if the key holds a SettingsStringValue, calling this with
    ''' True removes it and stores a new SettingsBooleanValue holding True.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Boolean) As SettingsBooleanValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsBooleanValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsBooleanValue Then
                    result = DirectCast(tempValue, SettingsBooleanValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsBooleanValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Guid) As SettingsGuidValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps for Guid. A Guid value already stored under the key is updated in place rather
    ''' than recreated.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Guid) As SettingsGuidValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsGuidValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsGuidValue Then
                    result = DirectCast(tempValue, SettingsGuidValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsGuidValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Uri) As SettingsUriValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps for Uri. The Uri object passed in is assigned to the value as given.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Uri) As SettingsUriValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsUriValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsUriValue Then
                    result = DirectCast(tempValue, SettingsUriValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsUriValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Drawing.Image) As SettingsImageValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps for images. An image stored under the key replaces any value of another class
    ''' with the same name.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Drawing.Image) As SettingsImageValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsImageValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsImageValue Then
                    result = DirectCast(tempValue, SettingsImageValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsImageValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddValue(name As String, value As Drawing.Color) As SettingsArgbValue
        Return SetOrAddValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps for colors. An existing color value is updated through SetValue rather than
    ''' through a Value property.
    ''' </summary>
    Public Function SetOrAddValue(path As String, name As String, value As Drawing.Color) As SettingsArgbValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsArgbValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsArgbValue Then
                    result = DirectCast(tempValue, SettingsArgbValue)
                    result.SetValue(value)
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsArgbValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    Public Function SetOrAddTextValue(name As String, value As String) As SettingsTextValue
        Return SetOrAddTextValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' A separate method name is needed because SetOrAddValue already takes a String for
    ''' SettingsStringValue. The two classes count as different here, so a string value stored under
    ''' the name is replaced by a text value, and SetOrAddValue with a String replaces a text value
    ''' the same way.
    ''' </summary>
    Public Function SetOrAddTextValue(path As String, name As String, value As String) As SettingsTextValue
        Dim tempValue As SettingsValueBase = Nothing, result As SettingsTextValue = Nothing, key As String = Nothing, n As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) Then
                n = Me
            Else
                n = GetOrAddNode(path)
            End If

            n.GetOrAddValuesNodeByName(name, key, n)

            If n.Values.BaseDictionary.TryGetValue(key, tempValue) Then
                If TypeOf tempValue Is SettingsTextValue Then
                    result = DirectCast(tempValue, SettingsTextValue)
                    result.Value = value
                Else
                    n.Values.BaseDictionary.Remove(key)
                End If
            End If

            If result Is Nothing Then
                result = New SettingsTextValue(key, value)
                n.Values.BaseDictionary.Add(key, result)
            End If

            Exit While
        End While

        Return result
    End Function

    ''' <summary>
    ''' Adds custom SettingsValueBase item to settings value collection.
    ''' Replaces the existing item with the same name.
    ''' </summary>
    ''' <param name="item">Instance of someclass that derives from <see cref="SettingsValueBase"/></param>
    Public Sub SetOrAddValue(item As SettingsValueBase)
        ' Stores item directly in this node under item.Name. The name is used literally, with no
        ' path splitting and no class check, so whatever was stored under that name is replaced.
        ' AddValuesFromStream and MergeContentTo both add values through here; item must not be
        ' Nothing, since item.Name is read first.
        Dim values As Dictionary(Of String, SettingsValueBase)

        values = _values.BaseDictionary()

        If values.ContainsKey(item.Name) Then
            _values.BaseDictionary()(item.Name) = item
        Else
            values.Add(item.Name, item)
        End If

        values = Nothing
    End Sub

#Region "Try/Get Value methods"

    ''' <summary>
    ''' The name-only TryGet overloads search from this node with an empty path.
    ''' </summary>
    Public Function TryGetStringValue(name As String, ByRef value As SettingsStringValue) As Boolean
        Return TryGetStringValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Each TryGet method takes these steps and returns False at the first failure: path not found,
    ''' name prefix not found, key missing, or a value of another class. Nothing is created along
    ''' the way. On False the value argument is left as the caller passed it.
    ''' </summary>
    Public Function TryGetStringValue(path As String, name As String, ByRef value As SettingsStringValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            ' Only a non-blank path is resolved through TryGetNode; a blank one means this node.
            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            ' A value stored under the name but of another class counts as missing. Example: a
            ' SettingsTextValue under the name makes this return False.
            If TypeOf tmp Is SettingsStringValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsStringValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetStringListValue(name As String, ByRef value As SettingsStringListValue) As Boolean
        Return TryGetStringListValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps as TryGetStringValue, matching only SettingsStringListValue.
    ''' </summary>
    Public Function TryGetStringListValue(path As String, name As String, ByRef value As SettingsStringListValue) As Boolean
        Dim retval As Boolean

        Dim tmp As SettingsValueBase = Nothing, key As String = Nothing, node As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsStringListValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsStringListValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetIntegerValue(name As String, ByRef value As SettingsIntegerValue) As Boolean
        Return TryGetIntegerValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsIntegerValue. A SettingsDoubleValue under the same name is
    ''' not returned as an integer.
    ''' </summary>
    Public Function TryGetIntegerValue(path As String, name As String, ByRef value As SettingsIntegerValue) As Boolean
        Dim retval As Boolean

        Dim tmp As SettingsValueBase = Nothing, key As String = Nothing, node As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsIntegerValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsIntegerValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetIntegerListValue(name As String, ByRef value As SettingsIntegerListValue) As Boolean
        Return TryGetIntegerListValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsIntegerListValue. A single SettingsIntegerValue under the
    ''' name does not match.
    ''' </summary>
    Public Function TryGetIntegerListValue(path As String, name As String, ByRef value As SettingsIntegerListValue) As Boolean
        Dim retval As Boolean

        Dim tmp As SettingsValueBase = Nothing, key As String = Nothing, node As SettingsNode = Nothing

        While True
            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsIntegerListValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsIntegerListValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetBooleanValue(name As String, ByRef value As SettingsBooleanValue) As Boolean
        Return TryGetBooleanValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsBooleanValue.
    ''' </summary>
    Public Function TryGetBooleanValue(path As String, name As String, ByRef value As SettingsBooleanValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsBooleanValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsBooleanValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetGuidValue(name As String, ByRef value As SettingsGuidValue) As Boolean
        Return TryGetGuidValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsGuidValue.
    ''' </summary>
    Public Function TryGetGuidValue(path As String, name As String, ByRef value As SettingsGuidValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsGuidValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsGuidValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetUriValue(name As String, ByRef value As SettingsUriValue) As Boolean
        Return TryGetUriValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsUriValue.
    ''' </summary>
    Public Function TryGetUriValue(path As String, name As String, ByRef value As SettingsUriValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsUriValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsUriValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetImageValue(name As String, ByRef value As SettingsImageValue) As Boolean
        Return TryGetImageValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsImageValue.
    ''' </summary>
    Public Function TryGetImageValue(path As String, name As String, ByRef value As SettingsImageValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsImageValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsImageValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

    Public Function TryGetArgbValue(name As String, ByRef value As SettingsArgbValue) As Boolean
        Return TryGetArgbValue(String.Empty, name, value)
    End Function

    ''' <summary>
    ''' Same steps, matching only SettingsArgbValue.
    ''' </summary>
    Public Function TryGetArgbValue(path As String, name As String, ByRef value As SettingsArgbValue) As Boolean
        Dim retval As Boolean

        While True
            Dim tmp As SettingsValueBase = Nothing
            Dim key As String = Nothing
            Dim node As SettingsNode = Nothing

            If String.IsNullOrWhiteSpace(name) Then
                Throw New ArgumentNullException(NameOf(name), "")
            End If

            If String.IsNullOrWhiteSpace(path) = False Then
                If TryGetNode(path, node) = False Then
                    retval = False
                    Exit While
                End If
            Else
                node = Me
            End If

            If node.TryGetValuesNodeByName(name, key, node) = False Then
                retval = False
                Exit While
            End If

            If node.Values.BaseDictionary.TryGetValue(key, tmp) = False Then
                retval = False
                Exit While
            End If

            If TypeOf tmp Is SettingsArgbValue = False Then
                retval = False
                Exit While
            End If

            value = DirectCast(tmp, SettingsArgbValue)
            retval = True
            Exit While
        End While

        Return retval
    End Function

#End Region

#Region "Get Value methods by default value"

    ''' <summary>
    ''' Uses an empty path, so name is resolved from this node.
    ''' </summary>
    Public Function GetStringValue(name As String, [default] As String) As SettingsStringValue
        Return GetStringValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Returns the stored object when it is found, so edits to it change the setting. Otherwise it
    ''' returns a new SettingsStringValue, built from the default with AES, that is added to no
    ''' node. Changes to that fallback are kept only if it is later passed to SetOrAddValue. The
    ''' fallback is named with name exactly as passed, prefix included, while a stored value carries
    ''' only the last segment.
    ''' </summary>
    Public Function GetStringValue(path As String, name As String, [default] As String) As SettingsStringValue
        Dim value As SettingsStringValue = Nothing
        Dim retval As SettingsStringValue

        If TryGetStringValue(path, name, value) = False Then
            retval = New SettingsStringValue(name, [default], EncryptionType.AES)
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetStringListValue(name As String, [default] As List(Of String)) As SettingsStringListValue
        Return GetStringListValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Same fallback rule. The default list goes to the new value object, which is not added to
    ''' this node.
    ''' </summary>
    Public Function GetStringListValue(path As String, name As String, [default] As List(Of String)) As SettingsStringListValue
        Dim value As SettingsStringListValue = Nothing
        Dim retval As SettingsStringListValue

        If TryGetStringListValue(path, name, value) = False Then
            retval = New SettingsStringListValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetIntegerValue(name As String, [default] As Integer) As SettingsIntegerValue
        Return GetIntegerValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Example: GetIntegerValue with name x and default 5 returns a new, unattached value holding 5
    ''' when nothing is stored under x. It does the same when x holds a Boolean, because
    ''' TryGetIntegerValue rejects other classes.
    ''' </summary>
    Public Function GetIntegerValue(path As String, name As String, [default] As Integer) As SettingsIntegerValue
        Dim value As SettingsIntegerValue = Nothing
        Dim retval As SettingsIntegerValue

        If TryGetIntegerValue(path, name, value) = False Then
            retval = New SettingsIntegerValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetIntegerListValue(name As String, [default] As List(Of Integer)) As SettingsIntegerListValue
        Return GetIntegerListValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Same fallback rule for integer lists; the stored object is returned when present.
    ''' </summary>
    Public Function GetIntegerListValue(path As String, name As String, [default] As List(Of Integer)) As SettingsIntegerListValue
        Dim value As SettingsIntegerListValue = Nothing
        Dim retval As SettingsIntegerListValue

        If TryGetIntegerListValue(path, name, value) = False Then
            retval = New SettingsIntegerListValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetBooleanValue(name As String, [default] As Boolean) As SettingsBooleanValue
        Return GetBooleanValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Same fallback rule. The default Boolean is used only when no SettingsBooleanValue is found.
    ''' </summary>
    Public Function GetBooleanValue(path As String, name As String, [default] As Boolean) As SettingsBooleanValue
        Dim value As SettingsBooleanValue = Nothing
        Dim retval As SettingsBooleanValue

        If TryGetBooleanValue(path, name, value) = False Then
            retval = New SettingsBooleanValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetGuidValue(name As String, [default] As Guid) As SettingsGuidValue
        Return GetGuidValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Same fallback rule for Guid values.
    ''' </summary>
    Public Function GetGuidValue(path As String, name As String, [default] As Guid) As SettingsGuidValue
        Dim value As SettingsGuidValue = Nothing
        Dim retval As SettingsGuidValue

        If TryGetGuidValue(path, name, value) = False Then
            retval = New SettingsGuidValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetUriValue(name As String, [default] As Uri) As SettingsUriValue
        Return GetUriValue(String.Empty, name, [default])
    End Function

    ''' <summary>
    ''' Same fallback rule for Uri values; the default Uri is passed to the new value object as
    ''' given.
    ''' </summary>
    Public Function GetUriValue(path As String, name As String, [default] As Uri) As SettingsUriValue
        Dim value As SettingsUriValue = Nothing
        Dim retval As SettingsUriValue

        If TryGetUriValue(path, name, value) = False Then
            retval = New SettingsUriValue(name, [default])
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetImageValue(name As String) As SettingsImageValue
        Return GetImageValue(String.Empty, name)
    End Function

    ''' <summary>
    ''' Takes no default. The fallback comes from the name-only SettingsImageValue constructor and
    ''' is not added to the node.
    ''' </summary>
    Public Function GetImageValue(path As String, name As String) As SettingsImageValue
        Dim value As SettingsImageValue = Nothing
        Dim retval As SettingsImageValue

        If TryGetImageValue(path, name, value) = False Then
            retval = New SettingsImageValue(name)
        Else
            retval = value
        End If

        Return retval
    End Function

    Public Function GetArgbValue(name As String) As SettingsArgbValue
        Return GetArgbValue(String.Empty, name)
    End Function

    ''' <summary>
    ''' Takes no default. The fallback color is Color.Empty.
    ''' </summary>
    Public Function GetArgbValue(path As String, name As String) As SettingsArgbValue
        Dim value As SettingsArgbValue = Nothing
        Dim retval As SettingsArgbValue

        If TryGetArgbValue(path, name, value) = False Then
            retval = New SettingsArgbValue(name, Drawing.Color.Empty)
        Else
            retval = value
        End If

        Return retval
    End Function

#End Region

#Region "Get custom type value"

    ''' <summary>
    ''' Looks only in this node's own values, by the name as given. There is no path splitting, so a
    ''' name containing DELIMITER is used as a literal key. Returns Nothing when absent, and
    ''' otherwise the value's ValueAsObject whatever its class.
    ''' </summary>
    Public Function GetValueAsObject(name As String) As Object
        Dim retval As Object, value As SettingsValueBase = Nothing

        If _values.BaseDictionary.TryGetValue(name, value) = False Then
            retval = Nothing
        Else
            retval = value.ValueAsObject
        End If

        Return retval
    End Function

#End Region

#Region "Standalone settings"

    ''' <summary>
    ''' Builds a StandaloneSettings that records this node's Key and Path. MergeContentTo with
    ''' replaceExisting True then adds a CreateCopy of every value and passes the child nodes on
    ''' through Nodes.MergeTo.
    ''' </summary>
    Public Function GetAsStandalone() As StandaloneSettings
        Dim retval = New StandaloneSettings(Key, Path)
        MergeContentTo(retval, True)
        Return retval
    End Function

#End Region

#Region "Merge settings"

    ''' <summary>
    ''' Copies this node as a child named Key under targetNode, or under a node reached from it.
    ''' </summary>
    Public Sub MergeToNode(targetNode As SettingsNode, replaceExisting As Boolean)
        Dim node As SettingsNode = Nothing, newNode As SettingsNode

        ' A standalone copy that recorded a non-blank Path is placed back under the node at that
        ' Path below targetNode, which is created if missing. Example: a standalone made from node
        ' B at path R + DELIMITER + A + DELIMITER + B first resolves that path under targetNode.
        If TypeOf Me Is StandaloneSettings AndAlso String.IsNullOrWhiteSpace(Path) = False Then
            If targetNode.TryGetNode(Path, node) = False Then
                targetNode = targetNode.GetOrAddNode(Path)
            Else
                targetNode = node
            End If
        End If

        If replaceExisting Then
            ' With replaceExisting, the old child of the same key is dropped first, so the merged
            ' child holds only this node's content. Without it, an existing child is kept and only
            ' the values it lacks are added.
            targetNode.Nodes.Remove(Key)
        End If

        ' GetOrAddNode splits Key on DELIMITER, so a key that contains it lands at a deeper level.
        newNode = targetNode.GetOrAddNode(Key)
        MergeContentTo(newNode, replaceExisting)
    End Sub

#End Region

#End Region

#Region "Retrieving of node object"

    ''' <summary>
    ''' Splits a value name into a node prefix and a key. With no delimiter, the whole name is the
    ''' key on this node. When the only delimiter is at index 0, the key starts one character in and
    ''' stays on this node. Otherwise the part before the last delimiter is resolved with
    ''' TryGetNode, and the key is the text starting one character after it. Example: A + DELIMITER
    ''' + B + DELIMITER + x gives key x on the node at A + DELIMITER + B.
    ''' </summary>
    Private Function TryGetValuesNodeByName(name As String, ByRef key As String, ByRef node As SettingsNode) As Boolean
        Dim retval As Boolean
        Dim _path As String, result As SettingsNode = Nothing

        If name.Contains($"{DELIMITER}") = False Then
            key = name
            node = Me
            retval = True
        ElseIf name.LastIndexOf(DELIMITER, StringComparison.Ordinal) = 0 Then
            key = name.Substring(1)
            node = Me
            retval = True
        Else
            key = name.Substring(name.LastIndexOf(DELIMITER, StringComparison.Ordinal) + 1)
            _path = name.Substring(0, name.LastIndexOf(DELIMITER, StringComparison.Ordinal))

            ' The only False result: the prefix path does not resolve, and node is left
            ' unassigned.
            If TryGetNode(_path, result) = False Then
                retval = False
            Else
                node = result
                retval = True
            End If
        End If

        Return retval
    End Function

    ''' <summary>
    ''' The same three cases as TryGetValuesNodeByName, but the prefix goes to GetOrAddNode. Missing
    ''' nodes are created, so there is no failure result. The SetOrAddValue overloads use this
    ''' method.
    ''' </summary>
    Private Sub GetOrAddValuesNodeByName(name As String, ByRef key As String, ByRef node As SettingsNode)
        Dim _path As String

        If name.Contains($"{DELIMITER}") = False Then
            key = name
            node = Me
        ElseIf name.LastIndexOf(DELIMITER, StringComparison.Ordinal) = 0 Then
            key = name.Substring(1)
            node = Me
        Else
            key = name.Substring(name.LastIndexOf(DELIMITER, StringComparison.Ordinal) + 1)
            _path = name.Substring(0, name.LastIndexOf(DELIMITER, StringComparison.Ordinal))
            node = GetOrAddNode(_path)
        End If
    End Sub

#End Region

#Region "Deserialization"

    ''' <summary>
    ''' Reads the node's values from the stream
    ''' </summary>
    ''' <param name="reader">Stream reader</param>
    Protected Sub AddValuesFromStream(reader As BinaryReader)
        ' Reads an Int32 count, then for each value its name, a ValueKind byte and the value's own
        ' data. The constructor of the matching class reads that data from the same reader. The
        ' order must match WriteToStream: the name is written there, and value.WriteToStream emits
        ' the rest, whose first byte has to be the kind read here.
        Dim name As String, kind As SettingsValueBase.ValueKind
        Dim count As Integer = reader.ReadInt32()

        For i As Integer = 1 To count
            name = reader.ReadString()
            kind = CType(reader.ReadByte(), SettingsValueBase.ValueKind)

            ' The kind byte picks which value class reads the next bytes, so a kind mismatch
            ' shifts every later read in the stream.
            Select Case kind
                Case SettingsValueBase.ValueKind.Argb
                    ' Values are added through SetOrAddValue(item), so when a name occurs twice in
                    ' the stream, the later entry replaces the earlier one.
                    SetOrAddValue(New SettingsArgbValue(name, reader))
                Case SettingsValueBase.ValueKind.Boolean
                    SetOrAddValue(New SettingsBooleanValue(name, reader))
                Case SettingsValueBase.ValueKind.Double
                    SetOrAddValue(New SettingsDoubleValue(name, reader))
                Case SettingsValueBase.ValueKind.Guid
                    SetOrAddValue(New SettingsGuidValue(name, reader))
                Case SettingsValueBase.ValueKind.Image
                    SetOrAddValue(New SettingsImageValue(name, reader))
                Case SettingsValueBase.ValueKind.IntegerList
                    SetOrAddValue(New SettingsIntegerListValue(name, reader))
                Case SettingsValueBase.ValueKind.Integer
                    SetOrAddValue(New SettingsIntegerValue(name, reader))
                Case SettingsValueBase.ValueKind.StringList
                    SetOrAddValue(New SettingsStringListValue(name, reader))
                Case SettingsValueBase.ValueKind.String
                    SetOrAddValue(New SettingsStringValue(name, reader))
                Case SettingsValueBase.ValueKind.Text
                    SetOrAddValue(New SettingsTextValue(name, reader))
                Case SettingsValueBase.ValueKind.Uri
                    SetOrAddValue(New SettingsUriValue(name, reader))
            End Select
        Next
    End Sub

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Writes the node, its values and its child nodes to the stream
    ''' </summary>
    ''' <param name="writer">Stream writer</param>
    Friend Sub WriteToStream(writer As BinaryWriter)
        ' Layout per node: key string, Int32 value count, the values, Int32 child count, then each
        ' child written the same way. Location is not written.
        writer.Write(Key)
        ' This count must equal the number of values that pass HasValue below. Otherwise the
        ' reader takes the child count, or child data, for more values.
        writer.Write(Values.AssignedCount)

        For Each value As SettingsValueBase In Values
            ' Values without HasValue are skipped, so unassigned entries do not come back after a
            ' reload.
            If value.HasValue Then
                writer.Write(value.Name)
                ' Only the name is written here. The value writes its kind byte and its data
                ' itself, matching the reads in AddValuesFromStream.
                value.WriteToStream(writer)
            End If
        Next

        ' The stream-reading constructor reads this count right after the value block.
        writer.Write(Nodes.Count)

        For Each node As SettingsNode In Nodes
            ' Each child writes its own key first, and that is the key the reading side passes
            ' into the constructor.
            node.WriteToStream(writer)
        Next
    End Sub

    ''' <summary>
    ''' Copies values into target. With replaceExisting, every value overwrites the one of the same
    ''' name; without it, only names not yet in target are added. Each value is added as
    ''' value.CreateCopy() rather than as the original object, and child nodes follow through
    ''' Nodes.MergeTo with the same flag.
    ''' </summary>
    Friend Sub MergeContentTo(target As SettingsNode, replaceExisting As Boolean)
        For Each value As SettingsValueBase In Values
            If replaceExisting Then
                target.SetOrAddValue(value.CreateCopy())
            ElseIf target.Values.BaseDictionary.ContainsKey(value.Name) Then
                Continue For
            Else
                target.SetOrAddValue(value.CreateCopy())
            End If
        Next

        Nodes.MergeTo(target, replaceExisting)
    End Sub

#End Region

#Region "ToString override"

    ''' <summary>
    ''' Returns the node rendered as XML text through XmlFileSerializer, not its key or path.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Xml.XmlFileSerializer.ToXmlString(Me)
    End Function

    ''' <summary>
    ''' Bound by name to the DebuggerDisplay attribute on the class, so renaming it breaks that
    ''' attribute.
    ''' </summary>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            Return String.Format("", Key, Values.Count, Nodes.Count)
        End Get
    End Property

#End Region

End Class

End Namespace
