Option Explicit On
Option Strict On


Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView


Namespace DataModelView


    ''' ------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a collection of <see cref="RowViewGroup"/>s <seealso cref="ModelGroup"/> that are currently in scope in the given <see cref="DataModelView.ModelView"/>
    ''' </summary>
    ''' ------------------------------------------------------------------------------------------------
    Public Class ModelViewInScopeGroupCollection
        Implements IEnumerable(Of RowViewGroup)

        ''' <summary>
        ''' Set to Nothing by DisposeThis.
        ''' </summary>
        Private m_ModelView As ModelView

        ''' <summary>
        '''  Holds a list of <see cref="RowViewGroup"/>s in their insertion to the collection.
        ''' </summary>
        Private m_ViewGroups As List(Of RowViewGroup)

        ''' <summary>
        ''' Holds a mapping between the <see cref="ModelGroup.Key"/>/<see cref="RowViewGroup.Key"/> of each group and the corresponding <see cref="RowViewGroup"/>.
        ''' </summary>
        Private m_GroupMap As Dictionary(Of Integer, RowViewGroup)

        ''' <summary>
        ''' Set only by DisposeThis and never reset.
        ''' </summary>
        Private m_IsDisposed As Boolean


#Region "CTOR"


        ''' <summary>
        ''' Initializes a new instance of <see cref="ModelViewInScopeGroupCollection"/> for the given <paramref name="parent"/>
        ''' </summary>
        ''' <param name="parent"></param>
        Friend Sub New(ByVal parent As ModelView)

            ' parent is stored as given. Add, Clear, RemoveGroup and every model query reach
            ' through it, so it must not be Nothing.
            m_ModelView = parent

            m_ViewGroups = New List(Of RowViewGroup)
            ' Keyed by GroupKey.Value. Every view in m_ViewGroups has exactly one entry here under
            ' that value, kept in step by Add, RemoveGroup and Clear.
            m_GroupMap = New Dictionary(Of Integer, RowViewGroup)

        End Sub 'New


#End Region 'CTOR


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the <see cref="DataModelView.ModelView"/> that this collection is associated with
        ''' </summary>
        ''' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property ModelView As ModelView
            Get
                Return m_ModelView
            End Get
        End Property ' ModelView

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the number of <see cref="RowGroupBase"/>s in this collection.
        ''' </summary>
        ''' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property Count As Integer
            Get
                ' Counts the list, which matches the map's count as long as both are changed
                ' together.
                Return m_ViewGroups.Count
            End Get
        End Property ' Count

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the capacity of this collection to the number of elements the collection can hold as per the
        ''' <see cref="List(Of T).Count"/> property.
        ''' </summary>
        ''' <see cref="List(Of T).TrimExcess"/>
        ''' ------------------------------------------------------------------------------------------------
        Public Sub TrimExcess()
            ' Only the list's spare capacity is released; the key map keeps its current size.
            m_ViewGroups.TrimExcess()
        End Sub 'TrimExcess

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Adds a <see cref="RowGroupBase"/> to the <see cref="RowViewGroup"/>s in this <see cref="ModelViewInScopeGroupCollection"/>
        ''' and returns a <see cref="RowViewGroup"/>
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns>A <see cref="RowViewGroup"/> instance that corresponds to this <see cref="ModelViewInScopeGroupCollection"/></returns>
        ''' <exception cref="ArgumentException"></exception>
        ''' ------------------------------------------------------------------------------------------------
        Public Function Add(ByVal item As RowGroupBase) As RowViewGroup
            ' A disposed group is refused with ArgumentException; a Nothing item fails with
            ' NullReferenceException when IsDisposed is read.
            If item.IsDisposed Then
                Throw New ArgumentException("Invalid group.")
            Else
                'Get or create the ndView
                Dim newView As RowViewGroup = Nothing
                ' When the key is already in scope the existing view is returned. No second view
                ' is created, the list and map stay one-to-one, and TrackGroupRow is not called
                ' again for it.
                If Not m_GroupMap.TryGetValue(item.Key.Value, newView) Then
                    newView = New RowViewGroup(item, Me)
                    'Add it to this modelview
                    m_ViewGroups.Add(newView)
                    ' The map is keyed by newView.Key.Value, so that value must equal
                    ' item.Key.Value or the lookup above will miss this view on the next Add.
                    ' Dictionary.Add throws ArgumentException on a key already present, and by
                    ' then the view is already in m_ViewGroups.
                    m_GroupMap.Add(newView.Key.Value, newView)
                    ' The model view is told about the new view only after both the list and the
                    ' map hold it.
                    m_ModelView.OnRowViewGroupAdded(newView)
                End If
                Return newView
            End If
        End Function 'Add


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes a <see cref="RowGroupBase"/> from the <see cref="RowViewGroup"/>s in this <see cref="ModelViewInScopeGroupCollection"/>
        ''' and returns a <see cref="Boolean"/>
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns>True if the group was successfully removed from the ModelView. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function Remove(ByVal item As RowGroupBase) As Boolean
            Return Remove(item.Key)
        End Function 'Remove


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes a <see cref="RowViewGroup"/> from the <see cref="RowViewGroup"/>s in this <see cref="ModelViewInScopeGroupCollection"/>
        ''' and returns a <see cref="Boolean"/>
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns>True if the group was successfully removed from the ModelView. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function Remove(ByVal item As RowViewGroup) As Boolean
            Return Remove(item.Key)
        End Function 'Remove


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes a <see cref="RowGroupBase"/> from the <see cref="RowViewGroup"/>s in this <see cref="ModelViewInScopeGroupCollection"/>
        ''' and returns a <see cref="Boolean"/>.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>True if the group was successfully removed from the ModelView. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function Remove(ByVal key As GroupKey) As Boolean
            'Get the ndView
            Dim ndView As RowViewGroup = Nothing
            ' Only the view's Dispose runs here; this method itself takes nothing out of
            ' m_ViewGroups or m_GroupMap. True means the key was found, and False means no view
            ' with that key is in scope, so removing an absent group is a no-op rather than an
            ' error.
            If m_GroupMap.TryGetValue(key.Value, ndView) Then
                ndView.Dispose()
                Return True
            End If
            Return False
        End Function 'Remove


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes the <see cref="RowViewGroup"/> (<seealso cref="RowGroup"/>s) from the collection of <see cref="RowViewGroup"/>s in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' ------------------------------------------------------------------------------------------------
        Public Sub Clear()
            ' The loop enumerates m_ViewGroups directly, so a view's DisposeThis must not add to
            ' or remove from this list. List(Of T) enumeration throws InvalidOperationException if
            ' the list changes mid-loop.
            For Each vGroup As RowViewGroup In m_ViewGroups
                vGroup.DisposeInternal()
            Next
            'Cleanup and restore collection
            m_ViewGroups.Clear()
            ' Both collections are emptied together so Count and key lookups agree that nothing is
            ' in scope.
            m_GroupMap.Clear()
            ' This runs last, after every view has been disposed and dropped from both
            ' collections.
            m_ModelView.OnRowViewGroupsCleared()
        End Sub 'Clear


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a <see cref="RowViewGroup"/> given a <see cref="RowGroupBase"/> in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="group"></param>
        ''' <returns>The corresponding <see cref="RowViewGroup"/> in this <see cref="ModelViewInScopeGroupCollection"/>, if any.</returns>
        ''' <exception cref="ArgumentException"></exception>
        ''' ------------------------------------------------------------------------------------------------
        Default Public ReadOnly Property Item(ByVal group As RowGroupBase) As RowViewGroup
            Get
                ' A disposed group throws ArgumentException; a group that is simply not in scope
                ' returns Nothing.
                If group.IsDisposed Then
                    Throw New ArgumentException("Invalid group.")
                Else
                    Return Item(group.Key.Value)
                End If
            End Get
        End Property 'Key2ndIndexer

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a <see cref="RowViewGroup"/>, given a <see cref="GroupKey"/> from this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>The corresponding <see cref="RowViewGroup"/> in this <see cref="ModelViewInScopeGroupCollection"/>, if any.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowViewGroup
            Get
                Return Item(key.Value)
            End Get
        End Property 'Key2ndIndexer

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a <see cref="RowViewGroup"/> given a <see cref="GroupKey"/> in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="groupKeyValue"></param>
        ''' <returns>The corresponding <see cref="RowViewGroup"/> in this <see cref="ModelViewInScopeGroupCollection"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Default Friend ReadOnly Property Item(ByVal groupKeyValue As Integer) As RowViewGroup
            Get
                ' A missing key returns Nothing rather than throwing.
                Dim newView As RowViewGroup = Nothing
                If Not m_GroupMap.TryGetValue(groupKeyValue, newView) Then
                    Return Nothing
                Else
                    Return newView
                End If
            End Get
        End Property


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Checks if the given <see cref="RowGroupBase"/> is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="group"></param>
        ''' <returns>True if the given group is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property Contains(ByVal group As RowGroupBase) As Boolean
            Get
                ' Unlike TryGetGroup, a disposed group throws ArgumentException here instead of
                ' giving False.
                If group.IsDisposed Then
                    Throw New ArgumentException("Invalid group.")
                Else
                    Return Contains(group.Key.Value)
                End If
            End Get
        End Property 'Contains

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Checks if the given <see cref="RowViewGroup"/> is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="groupView"></param>
        ''' <returns>True if the given group is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property Contains(ByVal groupView As RowViewGroup) As Boolean
            Get
                ' The disposed check comes before the key lookup, so a disposed view always throws
                ' and never yields True or False.
                If groupView.IsDisposed Then
                    Throw New ArgumentException("Invalid group.")
                Else
                    Return Contains(groupView.Key.Value)
                End If
            End Get
        End Property 'Contains


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Checks if the given <see cref="GroupKey"/> is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>True if the given group is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property Contains(ByVal key As GroupKey) As Boolean
            Get
                Return Contains(key.Value)
            End Get
        End Property 'Contains


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Checks if the given <see cref="GroupKey"/> is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <param name="groupKeyValue"></param>
        ''' <returns>True if the given group is In Scope in this <see cref="ModelViewInScopeGroupCollection"/>. False in any other case.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Friend ReadOnly Property Contains(ByVal groupKeyValue As Integer) As Boolean
            Get
                Return m_GroupMap.ContainsKey(groupKeyValue)
            End Get
        End Property 'Contains


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Tries to get a <see cref="RowViewGroup"/> that is in Scope in the this <see cref="ModelViewInScopeGroupCollection"/>,
        ''' assicated with the given <see cref="RowGroupBase"/>
        ''' </summary>
        ''' <param name="rowGroup">The <see cref="RowGroupBase"/> associated with the </param>
        ''' <param name="group">The <see cref="RowViewGroup"/> associated with the given <see cref="RowGroupBase"/> <paramref name="rowGroup"/>, if any.
        ''' In case when the given <paramref name="rowGroup"/> is not in this <see cref="ModelViewInScopeGroupCollection"/>, this parameter is set as
        ''' <see cref="Nothing"/>.</param>
        ''' <exception cref="ArgumentException"></exception>
        ''' <returns>True if the given group is in scope in the <see cref="ModelView"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function TryGetGroup(ByVal rowGroup As RowGroupBase, ByRef group As RowViewGroup) As Boolean

            ' A Nothing group yields False without assigning the ByRef group, so it keeps whatever
            ' value the caller passed in. A disposed group throws ArgumentException instead.
            If rowGroup Is Nothing Then
                Return False
            ElseIf rowGroup.IsDisposed Then
                Throw New ArgumentException("Invalid group.")
            Else
                Return TryGetGroup(rowGroup.Key.Value, group)
            End If

        End Function 'CheckedGroup


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Tries to get a <see cref="RowViewGroup"/> that is in Scope in the this <see cref="ModelViewInScopeGroupCollection"/>,
        ''' assicated with the given <see cref="RowGroupBase"/>
        ''' </summary>
        ''' <param name="key">The <see cref="GroupKey"/> associated with the </param>
        ''' <param name="group">The <see cref="RowViewGroup"/> associated with the given <see cref="RowGroupBase"/> <paramref name="key"/>, if any.
        ''' In case when the given <paramref name="key"/> is not in this <see cref="ModelViewInScopeGroupCollection"/>, this parameter is set as
        ''' <see cref="Nothing"/>.</param>
        ''' <returns>True if the given group is in scope in the <see cref="ModelView"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function TryGetGroup(ByVal key As GroupKey, ByRef group As RowViewGroup) As Boolean

            Return TryGetGroup(key.Value, group)

        End Function 'CheckedGroup


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Tries to get a <see cref="RowViewGroup"/> that is in scope in this <see cref="ModelViewInScopeGroupCollection"/>,
        ''' associated with the given <paramref name="groupKeyValue"/>.
        ''' </summary>
        ''' <param name="groupKeyValue">The <see cref="GroupKey"/> associated with the given <see cref="RowGroupBase"/>.</param>
        ''' <param name="group">The <see cref="RowViewGroup"/> associated with the given <paramref name="groupKeyValue"/>.
        ''' In case when the given <see cref="RowGroupBase"/> is not in this <see cref="ModelViewInScopeGroupCollection"/>,
        ''' this parameter is returned as <see cref="Nothing"/>.</param>
        ''' <returns>True if the given group is in scope in the <see cref="ModelView"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Friend Function TryGetGroup(ByVal groupKeyValue As Integer, ByRef group As RowViewGroup) As Boolean
            ' Dictionary.TryGetValue sets group to Nothing when the key is absent.
            Return m_GroupMap.TryGetValue(groupKeyValue, group)
        End Function 'CheckedGroup


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' associated with the given <paramref name="items"/>.
        ''' </summary>
        ''' <param name="items">The collection of <see cref="RowGroupBase"/>s used to create the resulting <see cref="RowViewGroupReadOnlyCollection"/></param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' that are associated with the given <paramref name="items"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetInScopeGroups(ByVal items As IEnumerable(Of RowGroupBase)) As RowViewGroupReadOnlyCollection

            ' result is reused on every pass. It is added only when TryGetGroup returns True, so a
            ' value left over from an earlier item is never added.
            Dim result As RowViewGroup = Nothing
            Dim retVal As New RowViewGroupCollection
            ' Nothing as items gives an empty collection. The result follows the order of items,
            ' not the insertion order of this collection, and any disposed group in items makes
            ' TryGetGroup throw ArgumentException.
            If items IsNot Nothing Then
                For Each item As RowGroupBase In items
                    If TryGetGroup(item, result) Then retVal.Add(result)
                Next item
            End If
            Return retVal.AsReadOnly

        End Function 'GetInScopeGroups


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the root <see cref="RowViewGroup"/>s ofthis <see cref="ModelViewInScopeGroupCollection"/>.
        ''' Root <see cref="ModelGroup"/>s are those <see cref="RowGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' that are not the <see cref="RowGroup.Parent"/> of other <see cref="RowGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the root <see cref="ModelGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/></returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function RootGroups() As RowViewGroupReadOnlyCollection

            ' Roots are decided across the whole model first and then filtered to what is in
            ' scope. An in-scope group whose parent is out of scope, but which is not itself a
            ' model root, is therefore not returned.
            Dim groupsRootsIn As RowGroupReadOnlyCollection =
                m_ModelView.Model.Groups.RootGroups()
            Return GetInScopeGroups(groupsRootsIn)

        End Function 'RootGroups


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Retrieves a collection of <see cref="RowViewGroup"/>s that are directly related to the given <paramref name="item"/>.
        ''' </summary>
        ''' <param name="item">The <see cref="ClassificationBase"/> used to retrieve a collection of <see cref="RowViewGroup"/>s associated with.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/>, containing the collection of <see cref="RowViewGroup"/>s that are
        ''' directly or indirectly related to the given <see cref="ClassificationBase"/>.</returns>
        ''' <exception cref="ArgumentNullException"></exception>
        ''' <remarks>This property returns the <see cref="RowViewGroup"/>s that have been assigned the given
        ''' classification <paramref name="item"/> as their first level <see cref="QueryClassificationCriterion"/>.
        ''' The command will not take into account <see cref="QueryClassificationCriterion"/>s with classification
        ''' that is lower or higher from the given <see cref="ClassificationBase"/>.</remarks>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByClassification(ByVal item As ClassificationBase, Optional ByVal includeChildClassifications As Boolean = False) As RowViewGroupReadOnlyCollection
            ' The model-wide query runs first and its result is then filtered to in-scope views,
            ' so the order follows the model's result.
            Dim groupsFiltered As RowGroupReadOnlyCollection = m_ModelView.Model.Groups.GetGroupsByClassification(item, includeChildClassifications)
            Return GetInScopeGroups(groupsFiltered)
        End Function 'GetGroupsByClassification


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' </summary>
        ''' <param name="item">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the collection of <see cref="RowViewGroup"/>s that are
        ''' associated with the given <paramref name="item"/>.</returns>
        ''' <exception cref="ArgumentException"></exception>
        ''' <remarks>The name query uses <see langword="String.Equals"/> to find the <see cref="RowViewGroup"/>s to be 
        ''' returned in the collection result.</remarks>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByName(ByVal item As String) As RowViewGroupReadOnlyCollection
            ' Exact, case-insensitive match: the same as the three-argument overload with
            ' StringOperator.Equal and caseSensitive False.
            Return GetGroupsByName(item, StringOperator.Equal, False)
        End Function 'GetGroupsByName


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' that match the given <paramref name="operator"/>, comparing to the given <paramref name="name"/>, with case sensitiveness if sett to true.
        ''' </summary>
        ''' <param name="name">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="operator">The rator used as search criterion.</param>
        ''' <param name="caseSensitive">A boolean flag that determines whether the query is case sensitive or not.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the collection of <see cref="RowViewGroup"/>s that are
        ''' associated with the given <paramref name="name"/>.</returns>
        ''' <exception cref="ArgumentException"></exception>
        ''' <remarks>The name query uses <see cref="String.Equals"/> to find the <see cref="RowViewGroup"/> to be returned as result.</remarks>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByName(ByVal name As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
            Dim groupsFiltered As RowGroupReadOnlyCollection = m_ModelView.Model.Groups.GetGroupsByName(name, [operator], caseSensitive)
            Return GetInScopeGroups(groupsFiltered)
        End Function 'GetGroupsByName


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' that match the given <paramref name="classification"/> criterion and that they have that name equals to the given <paramref name="name"/>.
        ''' </summary>
        ''' <param name="classification">The <see cref="Classification"/> to use as criterion to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="name">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the collection of <see cref="RowViewGroup"/>s that are
        ''' associated with the given <paramref name="classification"/> and that their <see cref="RowViewGroup.Name"/> match the one given as <paramref name="name"/>.</returns>
        ''' <remarks>The name query uses <see langword="String.Equals"/> to find the <see cref="RowViewGroup"/> to be returned as result.</remarks>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByClassificationAndName(ByVal classification As ClassificationBase, ByVal name As String) As RowViewGroupReadOnlyCollection
            ' Same as the three-argument overload with acceptChildClassifications False, so only
            ' groups whose own classification is the given one match.
            Return GetGroupsByClassificationAndName(classification, name, False)
        End Function 'GetGroupsByClassificationAndName

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of <see cref="RowViewGroup"/>s of this <see cref="ModelViewInScopeGroupCollection"/>
        ''' that match the given <paramref name="classification"/> criterion and that they have that name equals to the given <paramref name="name"/>.
        ''' </summary>
        ''' <param name="classification">The <see cref="Classification"/> to use as criterion to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="name">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="acceptChildClassifications">Gets or sets a Boolean flag that determines whether to use child classifications
        ''' <see cref="ClassificationBase.IsAncestorOf"/> to retrieve the groups contained by the given <paramref name="classification"/>.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> containing the collection of <see cref="RowViewGroup"/>s that are
        ''' associated with the given <paramref name="classification"/> and that their <see cref="RowViewGroup.Name"/> match the one given as <paramref name="name"/>.</returns>
        ''' <remarks>The name query uses <see langword="String.Equals"/> to find the <see cref="RowViewGroup"/> to be returned as result.</remarks>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByClassificationAndName(ByVal classification As ClassificationBase, ByVal name As String, ByVal acceptChildClassifications As Boolean) As RowViewGroupReadOnlyCollection

            ' Matching here is always ordinal and case-insensitive, with no operator or case flag
            ' to change it. The four-argument overload is the one that applies those settings.
            Dim comparisonType As StringComparison = StringComparison.OrdinalIgnoreCase 'This query is case ignore
            Dim resultCollection As New RowViewGroupCollection
            ' A Nothing, empty or whitespace-only name skips the scan and returns an empty
            ' collection, whatever the classification.
            If Not String.IsNullOrWhiteSpace(name) Then
                ' Only the query is trimmed; group names are compared as they stand. For example,
                ' "  wall " becomes "wall" and matches a group named "WALL", but not one named "
                ' Wall".
                name = name.Trim
                'Here we cannot use GroupsByName (based on the IX_ node 'indexer'),
                'because it is possible to have multiple selections
                For Each viewGroup As RowViewGroup In m_ViewGroups
                    Dim isMatch As Boolean = False
                    ' Groups without a classification never match, even when the name agrees.
                    If viewGroup.ModelGroup.HasClassification Then
                        ' Classifications are compared by reference with Is, so an equal but
                        ' distinct classification object does not match. With
                        ' acceptChildClassifications False only the group's own classification
                        ' counts; with True, groups classified under a descendant of it are taken
                        ' too.
                        If viewGroup.ModelGroup.Classification Is classification Then
                            isMatch = True
                        ElseIf acceptChildClassifications AndAlso viewGroup.ModelGroup.Classification.IsDescendantOf(classification) Then
                            isMatch = True
                        End If
                    End If
                    ' The name is read only once isMatch is True, because AndAlso stops early.
                    ' Results come out in the order the views were added to this collection.
                    If (isMatch AndAlso viewGroup.Name.Equals(name, comparisonType)) Then resultCollection.Add(viewGroup)
                Next
            End If
            Return resultCollection.AsReadOnly
        End Function 'GetGroupsByClassificationAndName


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Retrieves a collection of <see cref="RowViewGroup"/>s that are directly or indirectly related to the given <see cref="ClassificationBase"/>.
        ''' </summary>
        ''' <param name="item">The <see cref="ClassificationBase"/> used to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="name">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="[operator]">The rator used as search criterion.</param>
        ''' <param name="caseSensitive">A boolean flag that determines whether the query is case sensitive or not.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/>, containing the collection of <see cref="RowViewGroup"/>s that are
        ''' directly or indirectly related to the given <see cref="ClassificationBase"/>.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetGroupsByClassificationAndName(ByVal item As ClassificationBase,
                                                         ByVal name As String,
                                                         ByVal [operator] As StringOperator,
                                                         ByVal caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
            ' Unlike the three-argument overload, this one goes through the model's query, so
            ' operator and caseSensitive apply and the name is not trimmed here.
            Dim groupsFiltered As RowGroupReadOnlyCollection = m_ModelView.Model.Groups.GetGroupsByClassificationAndName(item, name, [operator], caseSensitive)
            Return GetInScopeGroups(groupsFiltered)
        End Function 'GetGroupsByClassificationAndName


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all the <see cref="RowViewGroup"/>s that not have a <see cref="Classification"/>,
        ''' currently in scope in the <see cref="ModelView"/>.
        ''' </summary>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> of <see cref="RowViewGroup"/>s.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetUnclassifiedGroups() As RowViewGroupReadOnlyCollection
            Dim groupsFiltered As RowGroupReadOnlyCollection = m_ModelView.Model.Groups.GetUnclassifiedGroups()
            Return GetInScopeGroups(groupsFiltered)
        End Function 'GetUnclassifiedGroups


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all the <see cref="RowViewGroup"/>s that not have a <see cref="Classification"/>
        ''' and that their name matches the given <see cref="String"/> <paramref name="name"/>,
        ''' currently in scope in the <see cref="ModelView"/>.
        ''' </summary>
        ''' <param name="name">The <see cref="String"/> to use to retrieve a collection of <see cref="RowViewGroup"/>s for.</param>
        ''' <param name="operator">The rator used as search criterion.</param>
        ''' <param name="caseSensitive">A boolean flag that determines whether the query is case sensitive or not.</param>
        ''' <returns>A <see cref="RowViewGroupReadOnlyCollection"/> of <see cref="RowViewGroup"/>s.</returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetUnclassifiedGroupsByName(ByVal name As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
            Dim groupsFiltered As RowGroupReadOnlyCollection = m_ModelView.Model.Groups.GetUnclassifiedGroupsByName(name, [operator], caseSensitive)
            Return GetInScopeGroups(groupsFiltered)
        End Function 'GetUnclassifiedGroupsByName


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Does the necessary cleanup of the given <see cref="RowViewGroup"/> whenever it gets 
        ''' removed permanently from the data model.
        ''' </summary>
        ''' ------------------------------------------------------------------------------------------------
        Friend Sub RemoveGroup(ByVal groupView As RowViewGroup)

            'Remove the group view from the filtered in groups of the modelview
            Dim isFilteredIn As Boolean
            ' The filtered-in state is read and saved in isFilteredIn before the key is taken out
            ' of FilteredInGroups. After that removal GroupIsFilteredIn would report False, and
            ' RemoveGroupView would be handed the wrong state.
            If m_ModelView.GroupIsFilteredIn(groupView.Key) Then
                isFilteredIn = True
                m_ModelView.FilteredInGroups.Remove(groupView.Key)
            Else
                isFilteredIn = False
            End If

            'Remove the group view from this collection
            m_ViewGroups.Remove(groupView)
            ' The list entry and the map entry leave together, so Count, enumeration and key
            ' lookups keep describing the same set of groups. The List.Remove just above scans
            ' every in-scope view, so removing many groups one at a time costs time in proportion
            ' to the count each time.
            m_GroupMap.Remove(groupView.Key.Value)

            'Remove the group view from the modelview lists
            m_ModelView.OnRowViewGroupRemoved(groupView, True)

        End Sub 'RemoveGroup


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns an enumerator that iterates through the <see cref="RowViewGroup"/>s 
        ''' of this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <returns></returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetEnumerator() As IEnumerator(Of RowViewGroup) Implements IEnumerable(Of RowViewGroup).GetEnumerator
            ' Enumeration follows insertion order. Adding, removing through RemoveGroup or
            ' clearing while a caller is enumerating makes the List(Of T) enumerator throw
            ' InvalidOperationException.
            Return m_ViewGroups.GetEnumerator()
        End Function 'IEnumerable(Of ModelViewInScopeGroupCollection).GetEnumerator

        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns an enumerator that iterates through this <see cref="ModelViewInScopeGroupCollection"/>.
        ''' </summary>
        ''' <returns></returns>
        ''' ------------------------------------------------------------------------------------------------
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Delegates to the generic enumerator so both interfaces walk the same list.
            Return GetEnumerator()
        End Function 'IEnumerable.GetEnumerator


        ''' ------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Disposes all the <see cref="RowViewGroup"/>s that are members of this <see cref="ModelViewInScopeGroupCollection"/> and sets the 
        ''' <see cref="ModelViewInScopeGroupCollection"/> as disposed.
        ''' </summary>
        ''' ------------------------------------------------------------------------------------------------
        Friend Sub DisposeThis()
            ' Calling this more than once does nothing after the first call.
            If Not IsDisposed Then
                ' Once this method has run these fields are Nothing, so members other than
                ' IsDisposed cannot be used afterwards; they dereference the fields.
                m_GroupMap.Clear()
                m_GroupMap = Nothing
                ' The views are disposed while m_ViewGroups is being enumerated, so a view's
                ' DisposeThis must not change this list here either.
                For Each vGroup As RowViewGroup In m_ViewGroups
                    vGroup.DisposeInternal()
                Next
                m_ViewGroups.Clear()
                m_ViewGroups = Nothing
                m_ModelView = Nothing
                m_IsDisposed = True
            End If
        End Sub 'DisposeThis


#Region "IS DISPOSED"

        ''' ----------------------------------------------------------------------
        ''' <summary>
        ''' Gets a boolean flag that determines whether this <see cref="ModelViewInScopeGroupCollection"/>
        ''' is deleted.
        ''' </summary>
        ''' ----------------------------------------------------------------------
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_IsDisposed
            End Get
        End Property 'IsDisposed

        ''' ----------------------------------------------------------------------
        ''' <summary>
        ''' Throws an <see cref="ObjectDisposedException"/> when this <see cref="ModelViewInScopeGroupCollection"/>
        ''' has been deleted as part of the model view.
        ''' </summary>
        ''' ----------------------------------------------------------------------
        Private Sub CheckIsDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.[GetType]().FullName)
            End If
        End Sub 'CheckIsDisposed

#End Region 'IS DISPOSED

    End Class 'ModelViewInScopeGroupCollection


End Namespace 'Belritro.Simplebim.Developer.Core.DataCube.DataModelView
