Namespace ReferenceGeometry

    ''' <summary>
    ''' Keeps information about 3D appearances overrides for certain 3D geometry nodes.
    ''' </summary>
    Public Class Appearance3DInfoCollection
        Private defaultAppearanceInfo As Appearance3DInfo
        ''' <summary>
        ''' Keyed by the node key's integer Value, not by the key object, so two keys with the same
        ''' Value share one entry.
        ''' </summary>
        Private nodesAppearancesInfo As Dictionary(Of Integer, Appearance3DInfo)

        ''' <summary>
        ''' Internal constructor
        ''' </summary>
        ''' <param name="defaultAppearance"></param>
        Friend Sub New(ByVal defaultAppearance As Appearance3DInfo)
            MyBase.New
            Me.defaultAppearanceInfo = defaultAppearance
            Me.nodesAppearancesInfo = New Dictionary(Of Integer, Appearance3DInfo)
        End Sub

        ''' <summary>
        ''' Internal method for adding node appearance info to the collection.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="nodeAppearance"></param>
        Friend Sub SetNodeAppearance(ByVal key As Identification.Geometry3DNodeKey, nodeAppearance As Appearance3DInfo)
            ' Setting an existing node replaces its override, so the last call for a node wins.
            If Me.nodesAppearancesInfo.ContainsKey(key.Value) Then
                Me.nodesAppearancesInfo.Item(key.Value) = nodeAppearance
            Else
                Me.nodesAppearancesInfo.Add(key.Value, nodeAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns true if the collection contains node appearance override for specified node key.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Default Public ReadOnly Property Contains(key As Identification.Geometry3DNodeKey) As Boolean
            Get
                ' This is the default property, so collection(key) yields whether an override
                ' exists (True or False), not the appearance itself.
                Return Me.nodesAppearancesInfo.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Contains default appearance info.
        ''' </summary>
        Public ReadOnly Property DefaultAppearance As Appearance3DInfo
            Get
                Return Me.defaultAppearanceInfo
            End Get
        End Property

        ''' <summary>
        ''' Tries to return overriden appearance info for the node.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="appearance"></param>
        ''' <returns></returns>
        Public Function TryGetNodeAppearance(key As Identification.Geometry3DNodeKey, ByRef appearance As Appearance3DInfo) As Boolean
            ' On a miss, appearance is set to the type's default value and False is returned.
            Return Me.nodesAppearancesInfo.TryGetValue(key.Value, appearance)
        End Function

        ''' <summary>
        ''' Returns 3D appearance info used for evaluating certain node.
        ''' </summary>
        ''' <param name="key">Node to get the appearance for.</param>
        ''' <returns>If the node has an appearance override defined then Appearance override is returned. Otherwise <see cref="DefaultAppearance">Default appearance</see> is retuned.</returns>
        Public Function GetNodeAppearance(ByVal key As Identification.Geometry3DNodeKey) As Appearance3DInfo
            Dim appearance As Appearance3DInfo = Nothing
            ' A node without an override falls back to the appearance passed to the constructor.
            If Me.nodesAppearancesInfo.TryGetValue(key.Value, appearance) Then
                Return appearance
            End If
            Return Me.defaultAppearanceInfo
        End Function
    End Class

    ''' <summary>
    ''' This class is used as a reference geometry definition override for certain 3D geometry nodes.
    ''' </summary>
    ''' <remarks>
    ''' Reference geometry &amp; information is evaluated on database server. Therefore any override must be serialized to XML.
    ''' Overriden information should be avoided wherever possible because serialized XML can be very large.
    ''' So user defined 3D appearances are preferred way for changing the 3D information.
    ''' </remarks>
    Public Class Appearance3DNodeOverride
        Implements IEnumerable(Of DataCube.Identification.Geometry3DNodeKey)

        ''' <summary>
        ''' Keyed by the node key object itself, so lookups rely on that type's equality.
        ''' </summary>
        Private nodeOverrides As Dictionary(Of DataCube.Identification.Geometry3DNodeKey, Appearance3D)

        Friend Sub New()
            Me.nodeOverrides = New Dictionary(Of DataCube.Identification.Geometry3DNodeKey, Appearance3D)
        End Sub

        ''' <summary>
        ''' Defines the new nodeOverride.
        ''' </summary>
        ''' <param name="nodeKey"></param>
        ''' <param name="appearance"></param>
        Public Sub AddOrReplace(nodeKey As Identification.Geometry3DNodeKey, appearance As Appearance3D)
            If Me.nodeOverrides.ContainsKey(nodeKey) Then Me.nodeOverrides(nodeKey) = appearance Else Me.nodeOverrides.Add(nodeKey, appearance)
        End Sub

        ''' <summary>
        ''' Tries to get override appearance for the specified node key.
        ''' </summary>
        ''' <param name="nodeKey"></param>
        ''' <param name="appearance"></param>
        ''' <returns></returns>
        Public Function TryGetValue(nodeKey As Identification.Geometry3DNodeKey, ByRef appearance As Appearance3D) As Boolean
            Return Me.nodeOverrides.TryGetValue(nodeKey, appearance)
        End Function

        ''' <summary>
        ''' Clears all information.
        ''' </summary>
        Public Sub Clear()
            Me.nodeOverrides.Clear()
        End Sub

        ''' <summary>
        ''' Copies all information.
        ''' </summary>
        ''' <param name="other"></param>
        Public Sub CopyFrom(ByVal other As Appearance3DNodeOverride)
            Me.nodeOverrides.Clear()
            For Each nodeAppearance In other.nodeOverrides
                Me.nodeOverrides.Add(nodeAppearance.Key, nodeAppearance.Value)
            Next
        End Sub

        Friend Sub SerializeToCubeStream(ByVal stream As Serialization.StreamSectionWriter)
            ' Stream layout is the count, then for each entry the integer node key and the string
            ' appearance key. DeserializeFromCubeStream reads this same order.
            stream.WriteInt32(Me.nodeOverrides.Count)
            For Each nodesAppearance In Me.nodeOverrides
                ' node key
                stream.WriteInt32(nodesAppearance.Key.Value)
                ' 3D appearance key
                stream.WriteString(nodesAppearance.Value.Key)
            Next
        End Sub

        Friend Sub DeserializeFromCubeStream(ByVal stream As Serialization.StreamSectionReader, ByVal headerLoaded As Boolean, ByVal cube As Cube)
            Dim totalCount As Integer = stream.ReadInt32()
            Dim nodeKey As Integer
            Dim appearanceKey As String
            Dim nodeAppearance As Appearance3D
            ' Entries are added to whatever is already held without clearing first. A node key
            ' that is already present, from the stream or after translation, makes Add throw. A
            ' count of zero or less adds nothing.
            For index As Integer = 1 To totalCount
                ' node key
                nodeKey = stream.ReadInt32()
                ' appearance key
                appearanceKey = stream.ReadString()
                ' Translation happens after both values are read and before the key is built, so
                ' stored keys match the loading cube's node numbering. Keys are used as read when
                ' headerLoaded is False.
                If headerLoaded Then nodeKey = cube.TranslateNodeKey(nodeKey)
                ' get node appearance
                nodeAppearance = cube.Appearances3D.Item(appearanceKey)
                ' set node info
                Me.nodeOverrides.Add(New Belritro.Simplebim.Developer.Core.DataCube.Identification.Geometry3DNodeKey(nodeKey), nodeAppearance)
            Next
        End Sub

        ''' <summary>
        ''' Returns enumerator over overriden appearances.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetEnumerator() As IEnumerator(Of DataCube.Identification.Geometry3DNodeKey) Implements IEnumerable(Of DataCube.Identification.Geometry3DNodeKey).GetEnumerator
            ' Enumerates node keys only, in dictionary order, which is not sorted.
            Return Me.nodeOverrides.Keys.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Non-generic enumeration delegates to the generic enumerator.
            Return Me.GetEnumerator
        End Function

        ''' <summary>
        ''' Returns true if the other object holds the same node appearance overrides.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As Appearance3DNodeOverride
            Dim otherAppearance As Appearance3D = Nothing
            If obj Is Nothing OrElse TypeOf obj IsNot Appearance3DNodeOverride Then Return False
            other = CType(obj, Appearance3DNodeOverride)
            ' Equal counts together with every key of this instance being found in other mean both
            ' hold the same key set. For example, two entries each with matching keys leave no
            ' room for an extra key.
            If Me.Count <> other.Count Then Return False
            For Each appearanceInfo As KeyValuePair(Of Identification.Geometry3DNodeKey, Appearance3D) In Me.nodeOverrides
                If Not other.TryGetValue(appearanceInfo.Key, otherAppearance) Then Return False
                ' Appearances are compared with Appearance3D.Equals. A matching key with a
                ' different appearance makes the two unequal.
                If otherAppearance.Equals(appearanceInfo.Value) Then Continue For
                Return False
            Next
            Return True
        End Function
    End Class


End Namespace
