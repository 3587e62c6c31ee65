' Keeps the row groups of one Model indexed three ways: by group key, by classification key, and
' from group key back to the classification key each group was filed under. The Add overloads,
' Replace and the stream loader YRH8aZSuA all end in ibgF1rUVH, which updates the three
' dictionaries together. Z4H0rP4WL reverses that registration. Groups without a classification go
' under ClassificationKey(0), which the unclassified queries read back. Query methods build a new
' read-only collection on each call, and enumeration walks the values of the key dictionary.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Namespace DataModel
Public Class ModelRowGroupCollection
    Implements IEnumerable(Of RowGroupBase)

    Private parentModel As Model
    ''' <summary>
    ''' Primary index. Count, Item, Contains, TryGetGroup and enumeration all read it, and a
    ''' duplicate GroupKey makes ibgF1rUVH throw here before the other indexes change.
    ''' </summary>
    Private groupsByKey As Dictionary(Of GroupKey, RowGroupBase)
    ''' <summary>
    ''' Holds one bucket per classification key. Z4H0rP4WL deletes a bucket once it empties, so
    ''' every stored bucket has at least one group.
    ''' </summary>
    Private groupsByClassification As Dictionary(Of ClassificationKey, RowGroupCollection)
    ''' <summary>
    ''' Reverse map, so removal finds the bucket the group was filed under rather than reading the
    ''' group's current Classification.
    ''' </summary>
    Private classificationByGroup As Dictionary(Of GroupKey, ClassificationKey)

    Friend Sub New(ByVal parent As Model)
        MyBase.New()
        parentModel = parent
        ' Clear calls this same method to reset to empty, fresh dictionaries.
        InitializeCollections()
    End Sub

    Private Sub InitializeCollections()
        groupsByKey = New Dictionary(Of GroupKey, RowGroupBase)
        groupsByClassification = New Dictionary(Of ClassificationKey, RowGroupCollection)
        classificationByGroup = New Dictionary(Of GroupKey, ClassificationKey)
    End Sub

    Friend ReadOnly Property Model() As Model
        Get
            Return parentModel
        End Get
    End Property

#Region "RowGroup Collection"
    ''' <summary>
    ''' Both checks run before any state changes: oldGroup must be connected and newGroup must not
    ''' be. Then newGroup.YjV268vKb receives oldGroup, oldGroup.Ft2QN0IB0(False) runs, newGroup is
    ''' registered, and only after that is the replaced event raised on the Model.
    ''' </summary>
    Public Function Replace(ByVal oldGroup As RowGroupBase, ByVal newGroup As RowGroupBase) As Boolean
        If oldGroup.IsConnected = False Then
            Throw New ArgumentException("Parameter oldGroup could not be found in the collection.")
        End If
        If newGroup.IsConnected = False Then
            newGroup.YjV268vKb(oldGroup)
        Else
            Throw New ArgumentException("Parameter newGroup is already part of the collection.")
        End If
        oldGroup.Ft2QN0IB0(False)
        ibgF1rUVH(newGroup)
        Model.OnRowGroupReplaced(New RowGroupReplacedEventArgs(newGroup))
    End Function
    Public Function Add(ByVal name As String, groupType As RowGroupType) As RowGroupBase
        ' A Nothing classification files the new group under ClassificationKey(0).
        Return Add(name, groupType, Nothing)
    End Function
    Public Function Add(ByVal name As String, groupType As RowGroupType, classification As ClassificationBase) As RowGroupBase
        Dim groupBase As RowGroupBase = Nothing
        Select Case groupType
            Case RowGroupType.Manual
                ' Manual, container and rule-based groups receive the Model; the ungrouped group
                ' is built without it.
                groupBase = New ManualRowGroup(Me, name, classification, Model)
            Case RowGroupType.Container
                groupBase = New ContainerRowGroup(Me, name, classification, Model)
            Case RowGroupType.RuleBased
                groupBase = New RuleBasedRowGroup(Me, name, classification, Model)
            Case RowGroupType.Ungrouped
                groupBase = New UngroupedRowGroup(Me, name, classification)
        End Select

        ' Registration comes before the event, so handlers of OnRowGroupAdded can already find the
        ' group in this collection.
        ibgF1rUVH(groupBase)

        Model.OnRowGroupAdded(New RowGroupAddedEventArgs(groupBase))

        Return groupBase
    End Function
    Public Function Add(ByVal item As RowGroupBase) As Boolean
        If item.IsConnected Then
            Throw New ArgumentException("Parameter item is already part of the collection.")
        End If
        ' The group's own Z4H0rP4WL receives this collection before the group goes into the
        ' indexes.
        item.Z4H0rP4WL(Me)
        ibgF1rUVH(item)

        Model.OnRowGroupAdded(New RowGroupAddedEventArgs(item))
    End Function

    ''' <summary>
    ''' Reads one group record, but only when the DebugSettings flag is set; otherwise nothing is
    ''' read. Read order is ordinal, identifier, name, classification, parent ordinal, state flag,
    ''' optional identities, a marker byte, metadata, section byte, section payload, optional
    ''' property definitions, then optional property values. The parent is not linked here; its
    ''' ordinal goes into groupParentMap.
    ''' </summary>
    Friend Sub YRH8aZSuA(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal readFlag As Boolean, groupParentMap As Dictionary(Of RowGroupBase, Integer))
        If DebugSettings.MostRecent.ZlP9EihqIGZek59OJH Then
            Dim group As RowGroupBase = Nothing
            Dim modelCube As Cube = parentModel.Cube
            Dim ordinal As Integer = reader.ReadInt32
            Dim identifier As String = reader.Ng3pgGHIA
            Dim groupName As String = reader.fYgW8dupu
            Dim classification As ClassificationBase = modelCube.BPmKgoACQ(reader, readFlag)
            Dim parentGroupOrd As Integer = reader.ReadInt32
            Dim state As Boolean = reader.ReadBoolean

            Dim identities As IdentityCollection = New IdentityCollection()
            ' A Boolean presence flag comes before the identity count; False means the list stays
            ' empty.
            If reader.ReadBoolean Then
                Dim pkCount As Integer = reader.ReadInt32
                For pkCount1 As Integer = 1 To pkCount
                    Dim identity As IdentityBase = modelCube.iXeUZuBox(reader, readFlag)
                    identities.Add(identity)
                Next
            End If

            ' This byte is read only to move past it; its value is not used.
            Dim sectionMarker = reader.ReadByte
            Dim metadata As MetadataCollection = New Global.Belritro.simplebim.Developer.Core.DataCube.Identification.MetadataCollection(reader, False)
            ' The section byte picks the concrete group type and which payload follows.
            Dim section As Cube.SectionNumber = reader.ReadByte
            Select Case section
                Case Cube.SectionNumber.csnManualGroups
                    reader.mPKP9gSqm()

                    group = New ManualRowGroup(Me, groupName, classification, Model)
                    ' Manual payload is a row count and then that many rows, each read through
                    ' modelCube.OpXrldDqW, handed to the group in a single AddRows call.
                    Dim rowCount As Integer = reader.ReadInt32
                    Dim rows As Global.Belritro.simplebim.Developer.Core.DataCube.Query.RowCollection = New Global.Belritro.simplebim.Developer.Core.DataCube.Query.RowCollection
                    For rowCount1 As Integer = 1 To rowCount
                        rows.Add(modelCube.OpXrldDqW(reader, readFlag, parentModel))
                    Next
                    CType(group, ManualRowGroup).AddRows(rows)
                Case Cube.SectionNumber.csnRuleBasedGroups
                    reader.AxZ2VKRTF(Cube.SectionNumber.csnRuleBasedGroups.ToString)

                    group = New RuleBasedRowGroup(Me, groupName, classification, parentModel)
                    ' Rule-based payload is a rule count and then that many RowGroupRule records,
                    ' each read straight from the stream.
                    Dim ruleCount As Integer = reader.ReadInt32
                    For ruleCount1 As Integer = 1 To ruleCount
                        CType(group, RuleBasedRowGroup).Rules.Add(New RowGroupRule(reader, readFlag, parentModel))
                    Next
                Case Cube.SectionNumber.csnContainerGroups
                    reader.AxZ2VKRTF(Cube.SectionNumber.csnContainerGroups.ToString)

                    ' Container and ungrouped sections carry no payload after the AxZ2VKRTF call.
                    group = New ContainerRowGroup(Me, groupName, classification, Model)
                Case Cube.SectionNumber.csnUngroupedRows
                    reader.AxZ2VKRTF(Cube.SectionNumber.csnUngroupedRows.ToString)

                    group = New UngroupedRowGroup(Me, groupName, classification)
                ' For any other section, reader.TQZ8TEcGv is called and group stays Nothing.
                ' Registration is then skipped, but the property sections below are still read so
                ' the stream position advances.
                Case Else
                    'Unexpected!!!
                    reader.TQZ8TEcGv()
            End Select

            ' -1 marks a root group. For example, parentGroupOrd 3 stores the entry (group, 3) for
            ' later linking.
            If parentGroupOrd <> -1 AndAlso group IsNot Nothing Then
                groupParentMap.Add(group, parentGroupOrd)
            End If

            If group IsNot Nothing Then
                ' The header values read at the start are applied before registration. This path
                ' raises no OnRowGroupAdded event.
                group.YRH8aZSuA(ordinal, metadata, identifier, identities, state)

                ibgF1rUVH(group)
            End If

            'Groupproperty
            If reader.ReadBoolean Then
                ' Definitions are consumed even when group is Nothing, so the next record starts
                ' at the right place.
                Dim propertyCount As Integer = reader.ReadInt32
                For propertyIndex As Integer = 1 To propertyCount

                    Dim definition As RowGroupPropertyDefinition = New RowGroupPropertyDefinition(reader, readFlag, modelCube)
                    If group IsNot Nothing Then
                        group.GroupProperties.Add(definition)
                    End If
                Next
            End If

            If reader.ReadBoolean Then
                Dim valueCount As Integer = reader.ReadInt32
                For valueIndex As Integer = 1 To valueCount
                    ' Each value is keyed by an identity. The matching property's definition
                    ' supplies the data type and aggregation type needed to decode it.
                    Dim key As IdentityBase = modelCube.iXeUZuBox(reader, readFlag)
                    Dim groupProperty As RowGroupProperty = group.GroupProperties.Item(key)
                    Dim value As CellValueBase = SAiLUqkCYGbgFeLf7b.r.Ppa72RORy(reader, groupProperty.Definition.DataType, groupProperty.Definition.AggregationType, modelCube)
                    If group IsNot Nothing Then
                        group.GroupProperties.TrySetValue(key, value)
                    End If
                Next
            End If
        Else
            'Ignore
        End If

    End Sub

    ''' <summary>
    ''' Registers a group in all three indexes. The key dictionary is written first, so a duplicate
    ''' key throws before any bucket changes. Example: two groups with no classification both
    ''' resolve to ClassificationKey(0) and share one bucket, created on first use.
    ''' </summary>
    Friend Sub ibgF1rUVH(group As RowGroupBase)
        'find collection for classification
        Dim key As ClassificationKey
        Dim groups As RowGroupCollection
        groups = Nothing

        'Add to Group collection by key
        groupsByKey.Add(group.Key, group)

        If group.Classification IsNot Nothing Then
            key = group.Classification.Key
        Else
            key = New ClassificationKey(0)
        End If

        If groupsByClassification.TryGetValue(key, groups) Then
            'Ok, found and added
        Else
            groups = New RowGroupCollection
            groupsByClassification.Add(key, groups)
        End If
        groups.Add(group)

        classificationByGroup.Add(group.Key, key)

        ' Child groups are also passed to their ParentGroup's vw.
        If group.HasParentGroup Then
            group.ParentGroup.vw(group)
        End If
    End Sub

    ''' <summary>
    ''' Does not edit the indexes itself; it disposes the group it finds. It returns True for a
    ''' known key and False for an unknown one, without throwing.
    ''' </summary>
    Public Function Remove(ByVal key As GroupKey) As Boolean
        Dim group As RowGroupBase = Nothing
        If groupsByKey.TryGetValue(key, group) Then
            group.Dispose()
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Inverse of ibgF1rUVH, driven by the stored classification key. If the group is missing from
    ''' the reverse map, only the key index is touched, and Dictionary.Remove on an absent key does
    ''' nothing.
    ''' </summary>
    Friend Sub Z4H0rP4WL(group As RowGroupBase)
        Dim key As ClassificationKey
        If classificationByGroup.TryGetValue(group.Key, key) Then
            classificationByGroup.Remove(group.Key)
            groupsByClassification(key).Remove(group)
            If groupsByClassification(key).Count = 0 Then
                groupsByClassification.Remove(key)
            End If
        End If
        groupsByKey.Remove(group.Key)
    End Sub

    ''' <summary>
    ''' Each group's wb runs first, then all three dictionaries are replaced by new empty ones
    ''' rather than emptied entry by entry.
    ''' </summary>
    Public Sub Clear()
        For Each entry As KeyValuePair(Of GroupKey, RowGroupBase) In groupsByKey
            entry.Value.wb()
        Next
        InitializeCollections()
    End Sub
    Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowGroupBase
        Get
            ' An absent key throws KeyNotFoundException; use TryGetGroup or Contains to test
            ' first.
            Return groupsByKey(key)
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return groupsByKey.Count
        End Get
    End Property
    Public Function Contains(key As GroupKey) As Boolean
        Return groupsByKey.ContainsKey(key)
    End Function

    Public Function TryGetGroup(ByVal key As GroupKey, ByRef group As RowGroupBase) As Boolean
        Return groupsByKey.TryGetValue(key, group)
    End Function

    ''' <summary>
    ''' Passes the row to KGWt1fQAy on every registered group, in key-dictionary order.
    ''' </summary>
    Friend Sub YjV268vKb(row As Row)
        For Each group As RowGroupBase In Me
            group.KGWt1fQAy(row)
        Next
    End Sub
#End Region

#Region "RowGroup Filter"
    ''' <summary>
    ''' Returns the groups whose HasParentGroup is False, gathered into a new collection.
    ''' </summary>
    Public Function RootGroups() As RowGroupReadOnlyCollection
        Dim groups As New RowGroupCollection()
        For Each group As RowGroupBase In Me
            If group.HasParentGroup Then
                'Skip
            Else
                groups.Add(group)
            End If
        Next
        Return groups.AsReadOnly()
    End Function

    Public Function GetGroupsByClassification(ByVal item As ClassificationBase, Optional includeChildClassifications As Boolean = False) As RowGroupReadOnlyCollection
        Dim groups As RowGroupCollection
        groups = Nothing
        ' item.Key is read directly, so item must not be Nothing. A classification without a
        ' bucket yields an empty result.
        If groupsByClassification.TryGetValue(item.Key, groups) Then
            'Ok=> Fill group with value of groups
        Else
            'fill with empty group
            groups = New RowGroupCollection
        End If
        If includeChildClassifications Then
            'Recurse Child classification
            Dim combined As New RowGroupCollection
            combined.Merge(groups)
            groups = combined
            CollectChildClassificationGroups(item, groups)
        End If
        Return groups.AsReadOnly()
    End Function

    ''' <summary>
    ''' Depth-first over Children: each child's bucket is merged, then that child's own children.
    ''' For example, with A over B over C, B's groups are merged and then C's.
    ''' </summary>
    Private Sub CollectChildClassificationGroups(ByVal classification As ClassificationBase, groups As RowGroupCollection)
        Dim childGroups As RowGroupCollection = Nothing
        For Each child As ClassificationBase In classification.Children
            If groupsByClassification.TryGetValue(child.Key, childGroups) Then
                groups.Merge(childGroups)
            Else
                'Nothing to do
            End If
            CollectChildClassificationGroups(child, groups)
        Next
    End Sub

    Public Function GetGroupsByName(ByVal item As String) As RowGroupReadOnlyCollection
        Dim comp As StringComparison = StringComparison.OrdinalIgnoreCase
        Dim groups As New RowGroupCollection
        ' A Nothing, empty or whitespace name returns an empty result.
        If String.IsNullOrWhiteSpace(item) Then
            'Empty=> no groups
        Else
            ' Matching is on the whole trimmed name, ignoring case. For example, "  Walls "
            ' matches "walls" but not "Walls 2".
            item = item.Trim
            For Each group As RowGroupBase In Me
                'Compare
                If group.Name.Equals(item, comp) Then
                    'Ok, Take this item
                    groups.Add(group)
                End If
            Next
        End If

        Return groups.AsReadOnly()
    End Function

    Public Function GetGroupsByClassificationAndName(ByVal classification As ClassificationBase, ByVal name As String, Optional ByVal useStartsWithLogic As Boolean = False) As RowGroupReadOnlyCollection
        Dim comp As StringComparison = StringComparison.OrdinalIgnoreCase 'Could be param...
        Dim groups As RowGroupCollection
        Dim classificationGroups As RowGroupReadOnlyCollection

        groups = New RowGroupCollection()
        If String.IsNullOrWhiteSpace(name) Then
            'Empty=> no groups
        Else
            name = name.Trim

            ' Only the classification's own bucket is searched; child classifications are not
            ' included.
            classificationGroups = GetGroupsByClassification(classification, False)
            For Each group As RowGroupBase In classificationGroups
                'Compare
                If useStartsWithLogic Then
                    ' With the prefix option, "Wa" matches "Walls" and "wall A". Otherwise the
                    ' whole name must equal the input, ignoring case.
                    If group.Name.StartsWith(name, comp) Then
                        'Ok, Take this item
                        groups.Add(group)
                    End If
                Else
                    If group.Name.Equals(name, comp) Then
                        'Ok, Take this item
                        groups.Add(group)
                    End If
                End If
            Next
        End If

        Return groups.AsReadOnly()
    End Function

    Public Function GetUnclassifiedGroups() As RowGroupReadOnlyCollection
        Dim key As ClassificationKey
        Dim groups As RowGroupCollection
        Dim result As RowGroupReadOnlyCollection

        groups = Nothing
        ' ClassificationKey(0) is the bucket ibgF1rUVH uses for groups with no classification.
        key = New ClassificationKey(0)

        If groupsByClassification.TryGetValue(key, groups) Then
            'Ok, found, nothing to do
        Else
            'Missing -> add empty
            groups = New RowGroupCollection
        End If

        result = groups.AsReadOnly()

        Return result
    End Function

    Public Function GetUnclassifiedGroupsByName(ByVal name As String) As RowGroupReadOnlyCollection
        Dim comp As StringComparison = StringComparison.OrdinalIgnoreCase 'Could be param...
        Dim groups As RowGroupCollection
        Dim unclassifiedGroups As RowGroupReadOnlyCollection

        groups = New RowGroupCollection()
        If String.IsNullOrWhiteSpace(name) Then
            'Empty=> no groups
        Else
            name = name.Trim

            ' Searches only the key-0 bucket, with the same trimming and case-insensitive
            ' whole-name rule as GetGroupsByName.
            unclassifiedGroups = Me.GetUnclassifiedGroups
            For Each group As RowGroupBase In unclassifiedGroups
                'Compare
                If group.Name.Equals(name, comp) Then
                    'Ok, Take this item
                    groups.Add(group)
                End If
            Next
        End If

        Return groups.AsReadOnly()
    End Function
#End Region

#Region "IEnumerable<RowGroupBase> Implementations"
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowGroupBase) Implements IEnumerable(Of RowGroupBase).GetEnumerator
        ' The enumerator walks the live dictionary, so adding or removing groups during a For Each
        ' over this collection throws InvalidOperationException.
        Return groupsByKey.Values.GetEnumerator
    End Function
    ''' <summary>
    ''' Non-generic form that forwards to the generic enumerator; IEnumerable_GetEnumerator forwards
    ''' here.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator
        Return GetEnumerator()
    End Function
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Repeat calls return at once because of disposedFlag. Clear runs first so each group's wb is
    ''' called, then every field is released and the flag is set.
    ''' </summary>
    Friend Sub jkOoy5YKt()
        If IsDisposed Then
            Return
        End If
        Me.Clear()
        groupsByKey = Nothing
        groupsByClassification = Nothing
        classificationByGroup = Nothing
        parentModel = Nothing
        disposedFlag = True
    End Sub
    Private disposedFlag As Boolean
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return disposedFlag
        End Get
    End Property
    ''' <summary>
    ''' Raises ObjectDisposedException named with this type's full name once jkOoy5YKt has run.
    ''' </summary>
    Private Sub ThrowIfDisposed()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub
#End Region


End Class
End Namespace
