Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification

    ''' <summary>
    ''' Base class for all classifications.
    ''' </summary>
    Public MustInherit Class ClassificationBase

        ''' <summary>
        ''' Resolves if the classification is valid.
        ''' </summary>
        ''' <returns>True if valid; otherwise false.</returns>
        Protected MustOverride Function ResolveIsValid() As Boolean

        ''' <summary>
        ''' Classification group.
        ''' </summary>
        Friend ReadOnly Property Group As RowGroupBase

        ''' <summary>
        ''' Model.
        ''' </summary>
        Public ReadOnly Property Model As Model
            Get
                ' Checked separately from IsValid, so a group that is not a classification still
                ' reports its model while it is undisposed.
                If (Me.Group Is Nothing) OrElse (Me.Group.IsDisposed) Then
                    Return Nothing
                Else
                    Return Me.Group.Model
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the classification is valid.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return _IsValid
            End Get
        End Property

        Private _IsValid As Boolean

        ''' <summary>
        ''' Returns the parent group.
        ''' </summary>
        ''' <remarks>
        ''' When this node is a ClassificationSystem, returns the Parent group or Nothing; when this node is a ClassificationItem returns a ClassificationSystem or a ClassificationItem node that is an ancestor of this node.
        ''' </remarks>
        Public ReadOnly Property Parent As ClassificationBase
            Get
                If Not Me.IsValid Then
                    Return Nothing
                Else
                    ' The chain stops at the first parent group that is neither a SYSTEM nor an
                    ' ITEM classification; ancestors above such a group are never reached.
                    If Not Me.Group.HasParentGroup Then
                        Return Nothing
                    Else
                        ' SYSTEM is tried before ITEM. A parent group can only pass one of the two
                        ' checks because they compare the same SourceKey.
                        Dim cp As New ClassificationSystem(Me.Group.ParentGroup)
                        If cp.IsValid Then
                            Return cp
                        Else
                            Dim ci As New ClassificationItem(Me.Group.ParentGroup)
                            If ci.IsValid Then
                                Return ci
                            Else
                                Return Nothing
                            End If
                        End If
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the ancestor ClassificationSystem node.
        ''' </summary>
        Public ReadOnly Property System As ClassificationSystem
            Get
                If TypeOf Me Is ClassificationSystem Then
                    Return DirectCast(Me, ClassificationSystem)
                Else
                    ' Walks up through Parent until a system is found. It returns Nothing when
                    ' this node is invalid or the chain breaks at a non-classification group.
                    Dim ancestor As ClassificationBase = Me
                    While Not (TypeOf ancestor Is ClassificationSystem)
                        ancestor = ancestor.Parent
                        If ancestor Is Nothing Then Return Nothing
                        If Not ancestor.IsValid Then Return Nothing
                    End While
                    If ancestor Is Nothing Then
                        Return Nothing
                    ElseIf Not TypeOf ancestor Is ClassificationSystem Then
                        Return Nothing
                    Else
                        Return DirectCast(ancestor, ClassificationSystem)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Creates the content of the given model view with the classification.
        ''' </summary>
        ''' <param name="modelView">Model view.</param>
        Public Sub AddToModelView(modelView As ModelView)
            ' The view group returned by InScopeGroups is the one added to FilteredInGroups, so
            ' these two calls must stay in this order.
            Dim viewGroup As RowViewGroup = modelView.InScopeGroups.Add(Me.Group)
            modelView.FilteredInGroups.Add(viewGroup)
        End Sub

        ''' <summary>
        ''' Retrieves the valid classification items directly below this classification.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of ClassificationItem)
            Get
                ' A new list is built on every read. Only direct child groups with an ITEM
                ' classification are included, and child systems are skipped.
                Dim result = New List(Of ClassificationItem)

                For Each child As RowGroupBase In Me.Group.ChildGroups
                    Dim item As New ClassificationItem(child)
                    If item.IsValid Then
                        result.Add(item)
                    End If
                Next

                Return result.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Protected constructor.
        ''' </summary>
        ''' <param name="group">Classification group.</param>
        Protected Sub New(group As RowGroupBase)
            ' Group must be assigned before ResolveIsValid runs, because the overrides read only
            ' Me.Group. Validity is computed once here and cached; later disposal or
            ' reclassification of the group does not change IsValid.
            Me._Group = group
            Me._IsValid = Me.ResolveIsValid()
        End Sub

        ''' <summary>
        ''' Retrieves a string value for the given key.
        ''' </summary>
        ''' <param name="key">The name of the property.</param>
        ''' <returns>String or Nothing.</returns>
        Protected Function GetStringPropertyValue(key As String) As String
            Dim property_ As RowGroupProperty = Nothing
            If Me.IsValid Then
                ' Returns Nothing unless the property exists, is a String column, uses FirstValue
                ' aggregation and has a resolved value.
                Dim identity As Identification.IdentityBase = Identities.GetIdentity(key, Me._Group.Model.Cube)
                property_ = Me._Group.GroupProperties(identity)
                If Not property_ Is Nothing Then
                    If property_.Definition.DataType = DataModel.Columns.ColumnType.String Then
                        If property_.Definition.AggregationType = AggregationType.FirstValue Then
                            If property_.HasResolvedValue Then
                                Return property_.ResolvedValue.ToString()
                            End If
                        End If
                    End If
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Retrieves a list of string values for the given key.
        ''' </summary>
        ''' <param name="key">The name of the property.</param>
        ''' <returns>List of strings or Nothing.</returns>
        Protected Function GetStringListPropertyValue(key As String) As List(Of String)
            Dim property_ As RowGroupProperty = Nothing
            If Me.IsValid Then
                ' Returns an empty list when an AllValues string property exists but has no value.
                ' It returns Nothing when the property is absent or of another type, so callers
                ' can tell the two cases apart.
                Dim identity As Identification.IdentityBase = Identities.GetIdentity(key, Me._Group.Model.Cube)
                property_ = Me._Group.GroupProperties(identity)
                If Not property_ Is Nothing Then
                    If property_.Definition.DataType = DataModel.Columns.ColumnType.String Then
                        If property_.Definition.AggregationType = AggregationType.AllValues Then
                            If property_.HasResolvedValue Then
                                Return New List(Of String)(DirectCast(property_.ResolvedValue, CellValues.StringValueList).Items)
                            Else
                                Return New List(Of String)
                            End If
                        End If
                    End If
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets a string value for the given key or adds the value to the classification.
        ''' </summary>
        ''' <param name="key">The name of the property.</param>
        ''' <param name="value">The value for the property.</param>
        Protected Function SetStringPropertyValue(key As String, value As String) As Boolean
            If Not Me.IsValid Then Return False
            Dim identity As Identification.IdentityBase = Identities.GetIdentity(key, Me._Group.Model.Cube)
            ' Fails when the key has no identity in the cube. Property setters in the derived
            ' classes discard this Boolean, so a failed write is silent.
            If identity Is Nothing Then Return False
            Return Me.Group.GroupProperties.TrySetValue(identity, New CellValues.StringValue(value))
        End Function

        ''' <summary>
        ''' Sets a string list value for the given key or adds the value to the classification.
        ''' </summary>
        ''' <param name="key">The name of the property.</param>
        ''' <param name="value">The value for the property.</param>
        Protected Function SetStringListPropertyValue(key As String, value As IEnumerable(Of String)) As Boolean
            If Not Me.IsValid Then Return False
            Dim identity As Identification.IdentityBase = Identities.GetIdentity(key, Me._Group.Model.Cube)
            If identity Is Nothing Then Return False
            Return Me.Group.GroupProperties.TrySetValue(identity, New CellValues.StringValueList(value))
        End Function

    End Class

    ''' <summary>
    ''' Classification item contained as group inside a parent classification system.
    ''' </summary>
    Public Class ClassificationItem
        Inherits ClassificationBase

        Public Sub New(group As DataModel.RowGroupBase)
            MyBase.New(group)
        End Sub

        Protected Overrides Function ResolveIsValid() As Boolean
            ' The classification items source key matches the category that GetOrAddClassificationItem uses when
            ' it creates item groups.
            If (Me.Group Is Nothing) OrElse (Me.Group.IsDisposed) Then
                Return False
            ElseIf Not Me.Group.HasClassification Then
                Return False
            ElseIf Me.Group.Classification.SourceKey <> Classifications.KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEM_ITEMS Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Gets or sets the location for the item.
        ''' </summary>
        Public Property Location As String
            Get
                Return Me.GetStringPropertyValue("LOCATION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("LOCATION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the item identification.
        ''' </summary>
        Public Property Identification As String
            Get
                Return Me.GetStringPropertyValue("IDENTIFICATION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("IDENTIFICATION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the item name.
        ''' </summary>
        Public Property Name As String
            Get
                Return Me.GetStringPropertyValue("NAME")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("NAME", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the description for the item.
        ''' </summary>
        Public Property Description As String
            Get
                Return Me.GetStringPropertyValue("DESCRIPTION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("DESCRIPTION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the item sort.
        ''' </summary>
        Public Property [Sort] As String
            Get
                Return Me.GetStringPropertyValue("SORT")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("SORT", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classified rows.
        ''' </summary>
        Public Property ClassifiedRows As IEnumerable(Of Row)
            Get
                ' Without child groups only the local rows are returned. Otherwise the item starts
                ' from Group.Rows and removes the rows of each valid, non-helper child item, so
                ' rows under helper children stay attributed to this item.
                If Not Me.Group.HasChildGroups Then
                    Return Me.Group.LocalRows
                Else
                    Dim result = New Query.RowCollection(Me.Group.Rows)
                    Dim childGroup As RowGroupBase = Nothing
                    For Each childGroup In Me.Group.ChildGroups
                        Dim childItem As New ClassificationItem(childGroup)
                        If childItem.IsValid AndAlso Not childItem.IsHelperGroup Then
                            result.Subtract(childGroup.Rows)
                        End If
                        ' Stops early once nothing is left to subtract from.
                        If result.Count = 0 Then Exit For
                    Next
                    Return result.AsReadOnly
                End If
            End Get
            Set(value As IEnumerable(Of Row))
                ' Only manual groups accept rows. For any other group type the assignment does
                ' nothing.
                If TypeOf Me.Group Is ManualRowGroup Then
                    CType(Me.Group, ManualRowGroup).SetRows(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Adds classified rows.
        ''' </summary>
        ''' <param name="items">Rows that need to be classified.</param>
        Public Sub AddClassifiedRows(items As IEnumerable(Of Row))
            ' Same rule as the ClassifiedRows setter: rows are ignored unless the group is a
            ' ManualRowGroup.
            If TypeOf Me.Group Is ManualRowGroup Then
                CType(Me.Group, ManualRowGroup).AddRows(items)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when this group is intended to be a classification without items; false otherwise.
        ''' </summary>
        ''' <remarks>
        ''' Classification for sectors, requirements or milestones cannot exist without items, therefore a helper (child) classification is added to the parent group.
        ''' </remarks>
        Public ReadOnly Property IsHelperGroup As Boolean
            Get
                ' An invalid item also reads as a helper group, because its Identification
                ' resolves to Nothing.
                Return String.IsNullOrEmpty(Me.Identification)
            End Get
        End Property

        ''' <summary>
        ''' This is a depth-first, pre-order search, so the first match in child order wins. An
        ''' empty request matches the first node without an identification, which is a helper group.
        ''' The stored identification is trimmed but the request is not, so callers trim it first.
        ''' </summary>
        Friend Function TryGetItem(requestedIdentification As String, ByRef result As ClassificationItem) As Boolean
            ' Verify whether this object is the requested one.
            If String.IsNullOrEmpty(requestedIdentification) Then
                ' This object is not the target item when an identification was not provided and this classification is not a helper group.
                If String.IsNullOrEmpty(Me.Identification) Then
                    result = Me
                    Return True
                End If
            ElseIf Not String.IsNullOrEmpty(Me.Identification) Then
                ' Comparison is ordinal and case-insensitive. For example, a stored " a1 " matches
                ' the request "A1".
                If Me.Identification.Trim.Equals(requestedIdentification, StringComparison.OrdinalIgnoreCase) Then
                    result = Me
                    Return True
                End If
            End If

            ' This object is not the requested one, therefore search for the requested item in child classification items.
            For Each subItem As ClassificationItem In Me.Items
                ' result is written only on a successful match, so on failure it keeps whatever
                ' the caller passed in.
                If subItem.TryGetItem(requestedIdentification, result) Then Return True
            Next
            Return False
        End Function

    End Class

    Public Class ClassificationSystem
        Inherits ClassificationBase

        Public Sub New(group As DataModel.RowGroupBase)
            MyBase.New(group)
        End Sub

        ''' <summary>
        ''' The classification systems source key matches the category looked up in GetOrAddClassificationSystem.
        ''' </summary>
        Protected Overrides Function ResolveIsValid() As Boolean
            If (Me.Group Is Nothing) OrElse (Me.Group.IsDisposed) Then
                Return False
            ElseIf Not Me.Group.HasClassification Then
                Return False
            ElseIf Me.Group.Classification.SourceKey <> Classifications.KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEMS Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Gets or sets the classification system name.
        ''' </summary>
        Public Property Name As String
            Get
                ' Unlike the property-backed getters, this returns String.Empty rather than
                ' Nothing for an invalid system. The setter is a no-op in that case.
                If Not Me.IsValid Then
                    Return String.Empty
                Else
                    Return Me.Group.Name
                End If
            End Get
            Set(value As String)
                If Me.IsValid Then Me.Group.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classification system description.
        ''' </summary>
        Public Property Description As String
            Get
                Return Me.GetStringPropertyValue("DESCRIPTION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("DESCRIPTION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classification system source.
        ''' </summary>
        Public Property Source As String
            Get
                Return Me.GetStringPropertyValue("SOURCE")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("SOURCE", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classification system edition.
        ''' </summary>
        Public Property Edition As String
            Get
                Return Me.GetStringPropertyValue("EDITION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("EDITION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classification system edition date.
        ''' </summary>
        Public Property EditionDate As String
            Get
                Return Me.GetStringPropertyValue("EDITION_DATE")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("EDITION_DATE", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets the classification system edition date as a normalized date.
        ''' </summary>
        Public ReadOnly Property EditionDateAsDate As Date?
            Get
                ' Date.TryParse uses the current culture, so the same stored text can parse
                ' differently on other machines. Missing or unparsable text yields Nothing.
                Dim result As Date = Date.MinValue
                Dim editionDateText As String = Me.EditionDate
                If editionDateText Is Nothing Then
                    Return Nothing
                ElseIf Not Date.TryParse(editionDateText, result) Then
                    Return Nothing
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the classification system location.
        ''' </summary>
        Public Property Location As String
            Get
                Return Me.GetStringPropertyValue("LOCATION")
            End Get
            Set(value As String)
                Me.SetStringPropertyValue("LOCATION", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the classification system reference tokens.
        ''' </summary>
        Public Property ReferenceTokens As List(Of String)
            Get
                ' Each read returns a new list copy. Changing it does not update the model; assign
                ' the list back to store changes.
                Return Me.GetStringListPropertyValue("REFERENCE_TOKEN")
            End Get
            Set(value As List(Of String))
                Me.SetStringListPropertyValue("REFERENCE_TOKEN", DirectCast(value, IEnumerable(Of String)))
            End Set
        End Property

        ''' <summary>
        ''' Tries to get an existing classification item by identification.
        ''' </summary>
        ''' <param name="identification">Classification item identification.</param>
        ''' <param name="item">Classification item when this item exists.</param>
        ''' <returns>True when classification item was found; otherwise false.</returns>
        Public Function TryGetExistingItem(identification As String, ByRef item As ClassificationItem) As Boolean
            ' Blank identifications never match, so the helper-group branch of TryGetItem is not
            ' reached from here. The trim here is what lets a padded request match.
            If String.IsNullOrWhiteSpace(identification) Then Return False

            identification = identification.Trim()
            For Each existingItem As ClassificationItem In Me.Items
                If existingItem.TryGetItem(identification, item) Then Return True
            Next

            Return False
        End Function

    End Class

    ''' <summary>
    ''' Classification systems collection.
    ''' </summary>
    Public Class ClassificationSystems

        Private _model As Model

        ''' <summary>
        ''' Unique identifier of the unknown or untrackable classification system.
        ''' </summary>
        Public Const UNKNOWN_CLASSIFICATION_SYSTEM_KEY As Integer = -1

        ''' <summary>
        ''' Name of the unknown or untrackable classification system.
        ''' </summary>
        Public Const UNKNOWN_CLASSIFICATION_SYSTEM_NAME As String = "Unknown"

        ''' <summary>
        ''' Name of unnamed classification system.
        ''' </summary>
        Public Const UNNAMED_CLASSIFICATION_SYSTEM_NAME As String = "Unnamed"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="model">Model.</param>
        Public Sub New(model As Model)
            Me._model = model
        End Sub

        ''' <summary>
        ''' Retrieves an unknown classification system; when it doesn't exist, it creates a new one.
        ''' </summary>
        ''' <returns>Classification system.</returns>
        Public Function GetOrAddUnknownClassificationSystem() As ClassificationSystem
            ' Source and Edition are overwritten on every call, even when the system already
            ' existed.
            Dim unknownSystem = Me.GetOrAddClassificationSystem(UNKNOWN_CLASSIFICATION_SYSTEM_NAME)
            unknownSystem.Source = UNKNOWN_CLASSIFICATION_SYSTEM_NAME
            unknownSystem.Edition = UNKNOWN_CLASSIFICATION_SYSTEM_NAME
            Return unknownSystem
        End Function

        ''' <summary>
        ''' Retrieves a classification system by name; when it doesn't exist, create a new one.
        ''' </summary>
        ''' <param name="name">Classification system name.</param>
        ''' <returns>Classification system.</returns>
        Public Function GetOrAddClassificationSystem(name As String) As ClassificationSystem
            ' Ensures the group classification categories exist before the systems category is looked up in
            ' the cube.
            Call Classifications.AddGroupCategoryClassification(Me._model)
            Dim systemClassificationsGroupCategory = Me._model.Cube.Classifications(Classifications.KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEMS)
            Dim classificationGroup As RowGroupBase = Nothing
            Dim exists As Boolean = False
            ' Only the first group with this name is used; any further groups with the same name
            ' are ignored.
            For Each classificationGroup In Me._model.Groups.GetGroupsByClassificationAndName(systemClassificationsGroupCategory, name)
                exists = True
                Exit For
            Next
            If Not exists Then
                ' Newly created systems are manual groups with ContainsUniqueRows enabled. A
                ' system found by name keeps whatever group type and settings it already has.
                classificationGroup = DirectCast(Me._model.Groups.Add(name, RowGroupType.Manual, systemClassificationsGroupCategory), ManualRowGroup)
                DirectCast(classificationGroup, ManualRowGroup).ContainsUniqueRows = True
            End If
            Return New ClassificationSystem(classificationGroup)
        End Function

        ''' <summary>
        ''' Retrieves a classification item; if it doesn't exist, it creates a new one.
        ''' </summary>
        ''' <param name="parent">Classification parent. Must be a classification system or classification item.</param>
        ''' <param name="identification">Classification item identification.</param>
        ''' <param name="name">Classification item name.</param>
        ''' <returns>Classification item connected to the parent group.</returns>
        Public Function GetOrAddClassificationItem(parent As ClassificationBase, identification As String, name As String) As ClassificationItem

            Dim result As ClassificationItem = Nothing
            ' The search covers the whole system of parent, not only its direct children. An
            ' existing item elsewhere in the tree is therefore moved under parent. parent must
            ' resolve to a system, or parent.System is Nothing.
            If parent.System.TryGetExistingItem(identification, result) Then
                ' When an item with the specified identification could be found, update the parent using the retrieved group.
                result.Group.ParentGroup = parent.Group
                ' The group name is built from the untrimmed identification, while the lookup used
                ' a trimmed copy. For example, identification "21" and name "Walls" give "Kategori
                ' 21: Walls".
                result.Group.Name = $"Kategori {identification}: {name}"
            Else
                ' Create a new classification item and attach it to the parent classification item.
                Dim itemClassificationsGroupCategory = parent.Model.Cube.Classifications(Classifications.KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEM_ITEMS)
                ' A blank identification never matches an existing item, so every call with one
                ' creates a new group.
                Dim itemClassificationGroup As RowGroupBase = parent.Model.Groups.Add($"Kategori {identification}: {name}", RowGroupType.Manual, itemClassificationsGroupCategory)
                itemClassificationGroup.ParentGroup = parent.Group
                result = New ClassificationItem(itemClassificationGroup)
            End If
            ' Both paths end by writing Name and Identification, so values on an existing item are
            ' replaced with the ones passed in.
            result.Name = name
            result.Identification = identification
            Return result
        End Function

    End Class

End Namespace
