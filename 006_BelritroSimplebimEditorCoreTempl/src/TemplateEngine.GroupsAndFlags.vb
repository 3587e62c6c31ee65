' Turns template items into model changes. It builds row groups from group definitions and
' translates nested template query items into a tree of query branches. It also attaches groups to
' a named parent and applies metadata add, replace and remove actions. The flag properties scan
' the item list to report which kinds of template items it holds. The include/exclude helpers find
' row views by a column's string or boolean value, narrow them through an IncludeExcludeEngine,
' and append classification-change and appearance commands to a list the caller supplies instead
' of executing them.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.Templates
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Exposed inside the assembly through IsReadOnly; being ReadOnly, it can only be assigned in a
    ''' constructor or initializer.
    ''' </summary>
    Private ReadOnly m_IsReadOnly As Boolean

    ''' <summary>
    ''' A blank parent name leaves the group's parent untouched, and so does a name that matches no
    ''' group. Without a source key the first group with that name wins. With a source key, the
    ''' first same-named group whose classification source key matches, ignoring case, wins; if none
    ''' matches, the parent is again left unchanged.
    ''' </summary>
    Private Sub SetParentGroup(group As RowGroupBase, parentGroupName As String, parentGroupSourceKey As String, targetModel As Model)
        If String.IsNullOrWhiteSpace(parentGroupName) Then Return
        Dim parentGroups As RowGroupReadOnlyCollection = targetModel.Groups.GetGroupsByName(parentGroupName, StringOperator.Equal, False)
        If parentGroups.Count > 0 Then
            If String.IsNullOrWhiteSpace(parentGroupSourceKey) Then
                group.ParentGroup = parentGroups.First
            Else
                For Each parentGroup As RowGroupBase In parentGroups
                    ' HasClassification is tested first so that Classification is only read on
                    ' groups that have one.
                    If parentGroup.HasClassification AndAlso parentGroup.Classification.SourceKey.Equals(parentGroupSourceKey, StringComparison.CurrentCultureIgnoreCase) Then
                        group.ParentGroup = parentGroup
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for any group type other than Manual, RuleBased or Container, so callers
    ''' must handle a missing group. A Manual definition that carries a query item is built as a
    ''' RuleBasedRowGroup. For example, GroupType Manual with Item set gives a rule-based group
    ''' whose rule comes from that item, while Manual with Item Nothing gives a plain
    ''' ManualRowGroup.
    ''' </summary>
    Private Function CreateRowGroup(item As DefineGroup, classification As ClassificationBase, targetModelView As ModelView) As RowGroupBase
        Dim group As RowGroupBase = Nothing
        Dim targetModel As Model = targetModelView.Model
        Select Case item.GroupType
            Case RowGroupType.Manual, RowGroupType.RuleBased
                If item.GroupType = RowGroupType.Manual AndAlso item.Item Is Nothing Then
                    group = New ManualRowGroup(item.Name, classification, targetModel)
                Else
                    group = New RuleBasedRowGroup(item.Name, classification, targetModel)
                    ' The root branch takes the definition's own logic, and AddQueryItems then
                    ' fills it recursively from the template query items.
                    Dim branch As New ModelRowQueryBranch(item.Item.Logic, targetModel)
                    CType(group, RuleBasedRowGroup).Rule = branch
                    AddQueryItems(item.Item, branch, targetModel)
                End If
            Case RowGroupType.Container
                group = New ContainerRowGroup(item.Name, classification, targetModel)
            Case Else
                'Do nothing
        End Select
        Return group
    End Function

    ''' <summary>
    ''' Walks the template query items in order and converts each one into a query item or a
    ''' sub-branch on the given branch. Keys or names that TryGetIdentity cannot resolve are
    ''' skipped, and an item with no resolved identities adds nothing. The single identity variable
    ''' is reused as the out target for every lookup, so it is copied into the list immediately
    ''' after each success.
    ''' </summary>
    Private Sub AddQueryItems(queryItems As ObjectQueryItems, branch As ModelRowQueryBranch, targetModel As Model)
        Dim identity As IdentityBase = Nothing
        For Each queryItem As ObjectQueryItemBase In queryItems.Items
            If TypeOf queryItem Is PropertyValueQueryItemBase Then
                Dim propertyValueItem As PropertyValueQueryItemBase = CType(queryItem, PropertyValueQueryItemBase)
                Dim identities As New List(Of IdentityBase)
                For Each keyOrName As String In propertyValueItem.IdentityKeysOrNames
                    If TryGetIdentity(keyOrName, propertyValueItem, targetModel.Cube, True, identity) Then
                        identities.Add(identity)
                    End If
                Next
                ' Only the string kind of property-value item produces a query item; other
                ' property-value items resolve identities but add nothing. For example, keys "A"
                ' and "B" where only "A" resolves give a string query over "A" alone.
                If identities.Count > 0 AndAlso TypeOf queryItem Is TemplateItem.StringValueQueryItem Then
                    Dim stringValueItem As TemplateItem.StringValueQueryItem = CType(queryItem, TemplateItem.StringValueQueryItem)
                    Dim stringQueryItem As New Query.StringValueQueryItem(identities, stringValueItem.[Operator], stringValueItem.CaseSensitive, stringValueItem.Values)
                    ' Each converted item gets its own new node from branch.AddQueryItem().
                    branch.AddQueryItem().AddQueryItem(stringQueryItem)
                End If
            ElseIf TypeOf queryItem Is ObjectIdentityQueryItem Then
                Dim objectIdentityItem As ObjectIdentityQueryItem = CType(queryItem, ObjectIdentityQueryItem)
                Dim identities As New List(Of IdentityBase)
                For Each keyOrName As String In objectIdentityItem.IdentityKeysOrNames
                    If TryGetIdentity(keyOrName, objectIdentityItem, targetModel.Cube, True, identity) Then
                        identities.Add(identity)
                    End If
                Next
                If identities.Count > 0 Then
                    Dim identityQueryItem As New TableIdentityQueryItem(identities)
                    branch.AddQueryItem().AddQueryItem(identityQueryItem)
                End If
            ElseIf TypeOf queryItem Is ObjectQueryItems Then
                Dim subItems As ObjectQueryItems = CType(queryItem, ObjectQueryItems)
                ' A nested item group becomes a sub-branch with its own logic, so the branch tree
                ' mirrors the template's nesting depth.
                Dim subBranch As ModelRowQueryBranch = branch.AddBranch(subItems.Logic)
                AddQueryItems(subItems, subBranch, targetModel)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The actionType argument overrides the item's own action unless it is Default. For example,
    ''' an item saying Remove run with actionType AddIfMissing only adds the key when it is absent.
    ''' </summary>
    Private Sub SetOrRemoveMetadata(item As SetOrRemoveMetadataItem, actionType As TemplateItemAction, metadataItems As MetadataCollection)
        Dim action As TemplateItemAction
        If actionType <> TemplateItemAction.Default Then
            action = actionType
        Else
            action = item.Action
        End If
        Select Case action
            Case TemplateItemAction.AddOrReplace
                metadataItems.SetItem(item.MetadataItem.Key, item.MetadataItem.Value)
            Case TemplateItemAction.AddIfMissing
                'Szina hozzáadunk, ha még nem létezik
                If Not metadataItems.Contains(item.MetadataItem.Key) Then metadataItems.SetItem(item.MetadataItem.Key, item.MetadataItem.Value)
            ' Removal is keyed only by the metadata key; the item's value plays no part here.
            Case TemplateItemAction.Remove
                metadataItems.RemoveItem(item.MetadataItem.Key)
            ' Ignore and any unlisted action leave the metadata unchanged.
            Case TemplateItemAction.Ignore
                'Do nothing
            Case Else
                'Do nothing
        End Select
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Friend ReadOnly Property IsReadOnly As Boolean
        Get
            Return m_IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Each of these flags returns True at the first item of the wanted kind, and an empty item
    ''' list gives False.
    ''' </summary>
    Public ReadOnly Property HasCubeItems As Boolean
        Get
            For Each item As TemplateItemBase In m_Items
                If TypeOf item Is CubeItemBase Then Return True
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property HasModelSchemaItems As Boolean
        Get
            For Each item As TemplateItemBase In m_Items
                If TypeOf item Is ModelSchemaItemBase Then Return True
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property HasModelDataItems As Boolean
        Get
            For Each item As TemplateItemBase In m_Items
                If TypeOf item Is ModelDataItemBase Then Return True
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property HasModelViewItems As Boolean
        Get
            For Each item As TemplateItemBase In m_Items
                If TypeOf item Is ModelViewItemBase Then Return True
                ' Beyond model-view items, identity additions to tables or columns with
                ' MakeDefaultResolved set, and every AddColumnToTable item, also count as
                ' model-view work.
                If (TypeOf item Is AddIdentityToTable AndAlso CType(item, AddIdentityToTable).MakeDefaultResolved) OrElse (TypeOf item Is AddIdentityToColumn AndAlso CType(item, AddIdentityToColumn).MakeDefaultResolved) OrElse TypeOf item Is AddColumnToTable Then Return True
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property HasModelDataValidationItems As Boolean
        Get
            For Each item As TemplateItemBase In m_Items
                If TypeOf item Is ValidationItemBase Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A False (exclude) puts the kept classification back and drops the column from the set. Any other
    ''' logic swaps it out and records the column, at most once.
    ''' </summary>
    Private Sub AddClassificationToColumn(ByVal logicType As LogicalType, ByVal classificationToKeep As ClassificationBase, ByVal classificationToSwap As ClassificationBase, targetColumnView As ColumnView, commands As List(Of ModelViewCommandBase), firstCh As HashSet(Of ColumnView))
        Select Case logicType
            Case LogicalType.False
                ReplaceClassificationInColumn(classificationToSwap, classificationToKeep, targetColumnView, commands)
                firstCh.Remove(targetColumnView)
            Case Else
                ReplaceClassificationInColumn(classificationToKeep, classificationToSwap, targetColumnView, commands)
                If Not firstCh.Contains(targetColumnView) Then firstCh.Add(targetColumnView)
        End Select
    End Sub
    ''' <summary>
    ''' Only queues commands: the removal is added before the addition. With keep K and swap S, the
    ''' False case queues remove S then add K, and any other logic queues remove K then add S.
    ''' </summary>
    Private Sub ReplaceClassificationInColumn(ByVal classificationToKeepOrAdd As ClassificationBase, classificationToSwapOrRemove As ClassificationBase, targetColumnView As ColumnView, commands As List(Of ModelViewCommandBase))
        Dim removeCommand As New RemoveColumnViewClassification(targetColumnView, classificationToSwapOrRemove)
        commands.Add(removeCommand)
        Dim addCommand As New AddColumnViewClassification(targetColumnView, classificationToKeepOrAdd)
        commands.Add(addCommand)
    End Sub

    ''' <summary>
    ''' The column is looked up by key or name, and nothing happens if it is not found. Each find
    ''' value runs its own search and its own helper call, so a row view matched by two values goes
    ''' through the helper twice. The colour settings come from the caller rather than from the
    ''' item.
    ''' </summary>
    Private Sub IncludeExcludeRowViewsBasedOnStringValues(item As IncludeExcludeRowViewsBasedOnStringValues, targetTableView As TableView, identityKeyToExclude As ClassificationBase, identityKeyToReplace As ClassificationBase, identityKeyToSet As ClassificationBase, engine As IncludeExcludeEngine, setColor As Boolean, appearanceColor As Drawing.Color, commands As List(Of ModelViewCommandBase))
        Dim includeExcludeColumn As ColumnView = Nothing
        If TryGetIdentity(item.FindColumnKeyOrName, targetTableView, includeExcludeColumn) Then
            For Each findValue As String In item.FindValues
                Dim includeExcludeRowViews As RowViewCollection = GetRowViewsForIncludeFilterItem(targetTableView, includeExcludeColumn, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, findValue, False)
                IncludeExcludeRowViewsHelper(item.IncludeResolved, identityKeyToExclude, identityKeyToReplace, identityKeyToSet, engine, includeExcludeRowViews.AsReadOnly(), setColor, appearanceColor, commands)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Uses a single resolved boolean find value, and takes colour and whether to apply it from the
    ''' item itself.
    ''' </summary>
    Private Sub IncludeExcludeRowViewsBasedOnBooleanValues(item As IncludeExcludeRowViewsBasedOnBooleanValue, targetTableView As TableView, identityKeyToExclude As ClassificationBase, identityKeyToReplace As ClassificationBase, identityKeyToSet As ClassificationBase, engine As IncludeExcludeEngine, commands As List(Of ModelViewCommandBase))
        Dim includeExcludeColumn As ColumnView = Nothing
        If TryGetIdentity(item.FindColumnKeyOrName, targetTableView, includeExcludeColumn) Then
            Dim includeExcludeRowViews As RowViewCollection = GetRowViewsForExcludeFilterItem(targetTableView, includeExcludeColumn, item.FindValueResolved, False)
            IncludeExcludeRowViewsHelper(item.IncludeResolved, identityKeyToExclude, identityKeyToReplace, identityKeyToSet, engine, includeExcludeRowViews.AsReadOnly(), item.HasColor, item.Color, commands)
        End If
    End Sub
    Private Sub IncludeExcludeRowViewsHelper(includeExclude As LogicalType, identityKeyToExclude As ClassificationBase, identityKeyToReplace As ClassificationBase, identityKeyToSet As ClassificationBase,
                                             engine As IncludeExcludeEngine, includeExcludeRowViews As RowViewReadOnlyCollection, setColor As Boolean, appearanceColor As Drawing.Color, commands As List(Of ModelViewCommandBase))
        ' The engine narrows the matched row views first. If none survive, no command is queued,
        ' not even the colour change.
        Dim productionRowViews As RowViewCollection = FilterIncludeExcludeRows(includeExcludeRowViews, engine)
        If productionRowViews.Count > 0 Then
            ' The three identity classifications are passed in a rotated order for each case.
            ' False (exclude) and True (include) swap the first two, and Unknown puts the set classification
            ' first. Any other logic value queues no identity change, but the colour below is
            ' still applied.
            Select Case includeExclude
                Case LogicalType.False
                    ReplaceRowViewClassification(identityKeyToReplace, identityKeyToExclude, identityKeyToSet, productionRowViews, commands)
                Case LogicalType.True
                    ReplaceRowViewClassification(identityKeyToExclude, identityKeyToReplace, identityKeyToSet, productionRowViews, commands)
                Case LogicalType.Unknown
                    ReplaceRowViewClassification(identityKeyToSet, identityKeyToReplace, identityKeyToExclude, productionRowViews, commands)
            End Select
            ' One appearance command covers all surviving row views at once.
            If setColor Then commands.Add(New Commands.SetRowViewAppearance(productionRowViews, appearanceColor))
        End If
    End Sub

End Class
