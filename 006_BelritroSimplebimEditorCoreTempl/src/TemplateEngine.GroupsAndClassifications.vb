' Helpers for the template engine that find or create row groups and group categories, search
' classifications by source key or name, and write IFC type metadata onto column identities. Group
' lookup has two modes. A group with a property-value definition is read from a name-keyed cache,
' or built as a rule-based group under the generic groups classification when that cache is empty.
' Any other group is matched by exact name among existing model groups. Column typing parses type
' names into ColumnType and then maps them to IFC type names, falling back to a lookup based on
' the column's unit type.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Conditions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Filters
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports Belritro.Simplebim.Developer.Core.Units

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Property-value group definitions keyed by group name. TryGetGroupInScope reads it only while
    ''' mRowGroupCacheByName is Nothing or empty.
    ''' </summary>
    Private ReadOnly mGroupDefinitionsWithCriteriaPropertyValues As Dictionary(Of String, DefineGroupBasedOnPropertyValues)



    ''' <summary>
    ''' Name-keyed cache of row groups. While it is Nothing or empty, TryGetGroupInScope builds
    ''' rule-based groups instead. Once it holds any entry, a name missing from it is reported as
    ''' not found, even if a definition exists for that name.
    ''' </summary>
    Private mRowGroupCacheByName As Dictionary(Of String, RowGroupBase)


    ''' <summary>
    ''' With importObjectsFromRuleGroups the name is matched with Contains, so "Wall" would also
    ''' match "Exterior Wall"; otherwise it must be equal. Only the first match is returned. Nothing
    ''' is created here, and mRowGroupBase is left untouched when the method returns False.
    ''' </summary>
    Private Function TryGetOrCreateGroupBasedOnClassification(ByVal groupName As String, ByVal mGroupBaseClassification As ClassificationBase, ByVal importObjectsFromRuleGroups As Boolean, ByVal mModel As Model, ByRef mRowGroupBase As RowGroupBase) As Boolean

        ' find groups
        Dim groupsByClassification As RowGroupReadOnlyCollection

        If importObjectsFromRuleGroups Then
            groupsByClassification = mModel.Groups.GetGroupsByClassificationAndName(mGroupBaseClassification, groupName, StringOperator.Contains, False)
        Else
            groupsByClassification = mModel.Groups.GetGroupsByClassificationAndName(mGroupBaseClassification, groupName, StringOperator.Equals, False)
        End If

        If groupsByClassification.Count = 0 Then
            Return False
        End If

        mRowGroupBase = groupsByClassification.First
        Return True
    End Function




#Region "Try get row group in the smallest target datamodel scope"


    ''' <summary>
    ''' groupBaseCreated is True only when a new rule-based group was built, and False when an
    ''' existing or cached group was found. On every False return it is left as the caller passed
    ''' it.
    ''' </summary>
    Private Function TryGetGroupInScope(ByVal groupName As String, ByVal groupDefinitionsWithCriteriaPropertyValues As Boolean, ByVal unitDictionary As Dictionary(Of UnitType, UnitDefinitionBase), ByVal modelView As ModelView,
                                         ByRef existingRowGroupBase As RowGroupBase, ByRef groupBaseCreated As Boolean) As Boolean


        Select Case groupDefinitionsWithCriteriaPropertyValues

            Case True

                Dim matchedGroup As RowGroupBase = Nothing

                ' With no usable cache, the group is built from its property-value definition. A
                ' name without a definition fails here.
                If mRowGroupCacheByName Is Nothing OrElse mRowGroupCacheByName.Count = 0 Then

                    If Not mGroupDefinitionsWithCriteriaPropertyValues.ContainsKey(groupName) Then
                        Return False
                    End If

                    ' The new group is placed under the classification stored under the generic
                    ' groups key of the view's cube.
                    Dim groupBaseClassification = modelView.Cube.Classifications.Item("DC:GROUPS:GENERIC")
                    existingRowGroupBase = SetupRuleBasedRowGroupForClass(mGroupDefinitionsWithCriteriaPropertyValues(groupName), unitDictionary, groupBaseClassification, modelView, False)

                    ' SetupRuleBasedRowGroupForClass can return Nothing, which is reported as not
                    ' found rather than as created.
                    If existingRowGroupBase Is Nothing Then
                        Return False
                    Else
                        groupBaseCreated = True
                        Return True
                    End If

                Else

                    ' On this path the definitions dictionary is not consulted at all. Only cached
                    ' groups count.
                    If Not mRowGroupCacheByName.TryGetValue(groupName, matchedGroup) Then Return False

                    existingRowGroupBase = matchedGroup
                    groupBaseCreated = False
                    Return True

                End If

            Case False
                ' Without a property-value definition, the group must already exist in the model
                ' with exactly this name. The first match is taken.
                Dim existingGroupCollection = modelView.Model.Groups.GetGroupsByName(groupName, StringOperator.Equals, False)
                If existingGroupCollection.Count > 0 Then
                    existingRowGroupBase = existingGroupCollection.First ' if there are two or more groups this shouldn't be intended anyway
                    groupBaseCreated = False
                    Return True
                End If

        End Select


        ' Reached only when the model holds no group with this exact name.
        Return False
    End Function


    ''' <summary>
    ''' On a cache hit, the model group is wrapped in a new RowViewGroup bound to this view. On a
    ''' miss, the view's in-scope groups are searched by name and the first one is returned.
    ''' </summary>
    Private Function TryGetRowViewGroupByNameInModelGroupCache(ByVal groupName As String, ByVal modelGroupCache As Dictionary(Of String, RowGroupBase), ByVal modelView As ModelView, ByRef rowViewGroupBase As RowViewGroup) As Boolean

        Dim rowGroupBase As RowGroupBase = Nothing

        If modelGroupCache.TryGetValue(groupName, rowGroupBase) Then
            rowViewGroupBase = New RowViewGroup(rowGroupBase, modelView)
            Return True
        Else

            Dim existingRowViewGroups = modelView.InScopeGroups.GetGroupsByName(groupName)

            If existingRowViewGroups.Count = 0 Then
                Return False
            Else
                rowViewGroupBase = existingRowViewGroups.First
                Return True
            End If

        End If

    End Function


    ''' <summary>
    ''' Searches only the view's in-scope groups under the given classification and returns the
    ''' first match. rowViewGroupBase is untouched on failure.
    ''' </summary>
    Private Function TryGetRowViewGroup(ByVal groupName As String, ByVal mGroupBaseClassification As ClassificationBase, ByVal modelView As ModelView, ByRef rowViewGroupBase As RowViewGroup) As Boolean

        Dim existingGroupCollection As RowViewGroupReadOnlyCollection = Nothing

        'find existing groups by classification and name match
        existingGroupCollection = modelView.InScopeGroups.GetGroupsByClassificationAndName(mGroupBaseClassification, groupName, True)

        If existingGroupCollection.Count = 0 Then
            Return False
        Else
            rowViewGroupBase = existingGroupCollection.First
            Return True
        End If

    End Function

#End Region


    ''' <summary>
    ''' Finds the group category root in the cube, then the classification beneath it that matches
    ''' groupName, and returns that classification's category, adding the category if it is not
    ''' there. Nothing is added when the root is missing or no classification matches.
    ''' </summary>
    Private Function TryGetOrCreateRowGroupCategory(ByVal groupName As String, targetModel As Model, ByRef mRowGroupCategory As RowGroupCategory) As Boolean

        Dim mGroupCategoryRoot As ClassificationBase = targetModel.Cube.Classifications.Item(Developer.Core.Libraries.DC.Classifications.GetGroupCategoryRootKey())
        Dim mGroupBaseClassification As ClassificationBase = Nothing

        If mGroupCategoryRoot Is Nothing Then

            Return False

        Else

            If Not TryGetClassification(mGroupCategoryRoot, groupName, mGroupBaseClassification) Then

                Return False

            End If

        End If


        ' The category is added only when TryGetCategory fails, so repeated calls with the same
        ' name reuse one category.
        If Not targetModel.GroupCategories.TryGetCategory(mGroupBaseClassification, mRowGroupCategory) Then
            mRowGroupCategory = targetModel.GroupCategories.Add(mGroupBaseClassification)
        End If

        Return True

    End Function


    ''' <summary>
    ''' Depth-first pre-order search that ignores case. Each node is tested by SourceKey and then by
    ''' Name before its children are visited in order, and the first hit ends the search. A parent
    ''' whose name matches therefore shadows any matching descendant.
    ''' </summary>
    Private Function TryGetClassification(ByVal mGroupCategoryRoot As ClassificationBase, ByVal classificationName As String, ByRef mGroupBaseClassification As ClassificationBase) As Boolean

        If mGroupCategoryRoot.SourceKey.Equals(classificationName, StringComparison.OrdinalIgnoreCase) Then
            mGroupBaseClassification = mGroupCategoryRoot
            Return True
        ElseIf mGroupCategoryRoot.Name.Equals(classificationName, StringComparison.OrdinalIgnoreCase) Then
            mGroupBaseClassification = mGroupCategoryRoot
            Return True
        End If

        If Not mGroupCategoryRoot.HasChildren Then
            Return False
        End If

        ' A failed child search may already have left mGroupBaseClassification unchanged, so the
        ' ByRef value is meaningful only when True is returned.
        For Each child In mGroupCategoryRoot.Children
            If TryGetClassification(child, classificationName, mGroupBaseClassification) Then
                Return True
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' An empty or whitespace name fails at once. Otherwise the name is tried as an exact
    ''' classification key first, and then every classification is scanned for a Name equal to it,
    ''' ignoring case, with the first one winning.
    ''' </summary>
    Private Function TryGetClassificationInCube(ByVal classificationName As String, ByVal cube As Cube, ByRef targetClassification As ClassificationBase) As Boolean

        If String.IsNullOrWhiteSpace(classificationName) Then
            Return False
        End If

        If cube.Classifications.TryGetValue(classificationName, targetClassification) Then
            Return True
        Else

            For Each child In cube.Classifications
                If child.Name.Equals(classificationName, StringComparison.OrdinalIgnoreCase) Then

                    targetClassification = child
                    Return True

                End If
            Next

            'not found
            Return False

        End If

    End Function


    ''' <summary>
    ''' COLUMNTYPE and TYPENAME are written only when TYPENAME is absent, so a type name set
    ''' beforehand is kept. For example, a Double column gets COLUMNTYPE "DOUBLE" and TYPENAME
    ''' "IfcReal". A MeasureValue column gets no IFC name from the column type, so its unit type
    ''' decides the TYPENAME.
    ''' </summary>
    Private Sub DefineColumnType(ByVal identity As IdentityBase, ByVal column As AddColumnToTable)

        'set column type
        If Not identity.Metadata.Contains("TYPENAME") Then
            ' The enum member name is uppercased, for example ColumnType.TimeOfDay becomes
            ' "TIMEOFDAY".
            identity.Metadata.SetItem("COLUMNTYPE", column.ColumnTypeResolved.ToString.ToUpper)

            Dim customTypeName As String = ColumnTypeToIfcTypeName(column.ColumnTypeResolved)
            If String.IsNullOrEmpty(customTypeName) Then
                customTypeName = GetIfcClassFromUnitType(column.ColumnUnitTypeResolved)
            End If

            ' When neither the column-type mapping nor the unit-type lookup yields a name,
            ' TYPENAME stays unset.
            If Not String.IsNullOrEmpty(customTypeName) Then
                identity.Metadata.SetItem("TYPENAME", customTypeName)
            End If

        End If

        'set quantity or property set type
        If identity.Metadata.ContainsValue("SOURCE", "PROPERTYSET") Then

            ' QUANTITYTYPE is added only for identities whose SOURCE is PROPERTYSET and only when
            ' it is absent. Unit types other than the six listed leave it unset.
            If Not identity.Metadata.Contains("QUANTITYTYPE") Then

                Select Case column.ColumnUnitTypeResolved
                    Case UnitType.Area
                        identity.Metadata.SetItem("QUANTITYTYPE", "AREA")
                    Case UnitType.Count
                        identity.Metadata.SetItem("QUANTITYTYPE", "COUNT")
                    Case UnitType.Length
                        identity.Metadata.SetItem("QUANTITYTYPE", "LENGTH")
                    Case UnitType.Mass
                        identity.Metadata.SetItem("QUANTITYTYPE", "MASS")
                    Case UnitType.Time
                        identity.Metadata.SetItem("QUANTITYTYPE", "TIME")
                    Case UnitType.Volume
                        identity.Metadata.SetItem("QUANTITYTYPE", "VOLUME")
                    Case Else
                End Select

            End If

        ElseIf identity.Metadata.ContainsValue("SOURCE", "ELEMENTQUANTITY") Then

            'do not add QUANTITYTYPE
            'do not change TYPENAME

        End If


    End Sub


    ''' <summary>
    ''' Lowercases the name and removes spaces before matching, so "Whole Number" becomes
    ''' "wholenumber" and maps to Integer, and "Yes/No" maps to Boolean. Null, empty and
    ''' unrecognised names give ColumnType.Unknown.
    ''' </summary>
    Friend Shared Function ParseColumnType(ByVal typeName As String) As ColumnType

        If String.IsNullOrEmpty(typeName) Then
            Return ColumnType.Unknown
        End If

        Select Case typeName.ToLower.Replace(" ", "")
            Case "boolean", "yes/no"
                Return ColumnType.Boolean
            Case "double", "number"
                Return ColumnType.Double
            Case "integer", "wholenumber"
                Return ColumnType.Integer
            Case "logical"
                Return ColumnType.Logical
            Case "string", "text"
                Return ColumnType.String
            Case "date"
                Return ColumnType.Date
            Case "datetime"
                Return ColumnType.DateTime
            Case "timeofday"
                Return ColumnType.TimeOfDay
            Case "reference"
                Return ColumnType.Reference
            Case "measurevalue", "measure"
                Return ColumnType.MeasureValue
            Case "mixed"
                Return ColumnType.Mixed
            Case Else
                Return ColumnType.Unknown
        End Select

    End Function


    ''' <summary>
    ''' Reference, MeasureValue, Mixed and Unknown return an empty string, which DefineColumnType
    ''' treats as a cue to try the unit-type lookup.
    ''' </summary>
    Friend Shared Function ColumnTypeToIfcTypeName(ByVal columnTypeValue As ColumnType) As String

        Select Case columnTypeValue
            Case ColumnType.Date
                Return "IfcDate"
            Case ColumnType.DateTime
                Return "IfcDateTime"
            Case ColumnType.TimeOfDay
                Return "IfcTime"
            Case ColumnType.String
                Return "IfcLabel"
            Case ColumnType.Boolean
                Return "IfcBoolean"
            Case ColumnType.Double
                Return "IfcReal"
            Case ColumnType.Integer
                Return "IfcInteger"
            Case ColumnType.Logical
                Return "IfcLogical"
            Case Else
                Return String.Empty
        End Select

    End Function

End Class
