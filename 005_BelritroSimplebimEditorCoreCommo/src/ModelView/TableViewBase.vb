' Builds a table view over a model table, deciding which model columns get column views and which
' rows pass filtering. BeforeCreateColumns resolves every identity and classification key from the
' model and cube, then sets two table-level flags. GetNewColumn, IsExcludableColumn and
' IsSpecialColumn read those keys, so they rely on BeforeCreateColumns having run first.
' AfterCreateColumns tags each in-scope column as included. ColumnFilterInternal and
' RowFilterInternal defer to the model view's IncludeExcludeEngine, and row filtering is also
' gated by sub-model membership and space-boundary isolation.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace ModelView


    Public Class TableViewBase
        Inherits SimpleBim.Developer.Core.DataCube.DataModelView.TableView


        ''' <summary>
        ''' Nothing until BeforeCreateColumns copies Me.ModelView into it. The filter functions and
        ''' AfterCreateColumns dereference it, so they depend on that step.
        ''' </summary>
        Protected _modelview As ModelViewBase
        Private _defaultIdentitySourceKey As String

        ''' <summary>
        ''' Each key is resolved once per table view in BeforeCreateColumns. IsSpecialColumn tests a
        ''' column's own identities against the first four keys, and its table's identities against
        ''' the ifcFile and clash keys.
        ''' </summary>
        Private _containsIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _containedByIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _containedByTypeIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _containedByNameIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _ifcFileIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _clashIdentityKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        ''' <summary>
        ''' A column whose identities include this key gets no view when it also has a flat identity
        ''' (see IsExcludableColumn).
        ''' </summary>
        Private _globalIdKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _spaceBoundaryKey As SimpleBim.Developer.Core.DataCube.Identification.ClassificationKey

        ''' <summary>
        ''' Along with _ifcFileIdentityKey, these are checked against the table's own identities to
        ''' decide whether every row is accepted.
        ''' </summary>
        Private _projectKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _siteKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _buildingKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey
        Private _buildingStoreyKey As SimpleBim.Developer.Core.DataCube.Identification.IdentityKey

        ''' <summary>
        ''' Used by IsSpecialColumn: any column carrying this classification always gets a view.
        ''' </summary>
        Private _unitDefinitionClassificationKey As SimpleBim.Developer.Core.DataCube.Identification.ClassificationKey
        ''' <summary>
        ''' In GetNewColumn, a column without this classification is kept only if an identity
        ''' carries placeholder metadata.
        ''' </summary>
        Private _fromTemplateClassificationKey As SimpleBim.Developer.Core.DataCube.Identification.ClassificationKey
        Private _readOnlyClassificationKey As SimpleBim.Developer.Core.DataCube.Identification.ClassificationKey
        ''' <summary>
        ''' Both flags are only ever set to True, never reset, and RowFilterInternal checks them
        ''' before anything else.
        ''' </summary>
        Private _acceptAllRowsForThisTable As Boolean
        Private _isSpaceBoundaryTable As Boolean
        ''' <summary>
        ''' Only forwards to the base. No keys are resolved here, so the fields stay empty until
        ''' BeforeCreateColumns.
        ''' </summary>
        Public Sub New(ByVal modelView As SimpleBim.Developer.Core.DataCube.DataModelView.ModelView, ByVal modelTable As SimpleBim.Developer.Core.DataCube.DataModel.Table)
            MyBase.New(modelView, modelTable)
        End Sub

        Protected Overrides Sub BeforeCreateColumns()

            ' The base runs first, and only then are this class's keys resolved.
            MyBase.BeforeCreateColumns()

            _modelview = Me.ModelView
            Dim defIdentity As SimpleBim.Developer.Core.DataCube.Identification.SemanticIdentity = Nothing

            ' These identities are resolved through the DC library against the table's model,
            ' while the group below indexes the cube's collections directly.
            _containsIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity(HiddenStrings.IdentityTexts.GetString(9410), Me.ModelTable.Model).Key
            _containedByIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity(HiddenStrings.IdentityTexts.GetString(9502), Me.ModelTable.Model).Key
            _containedByTypeIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity(HiddenStrings.IdentityTexts.GetString(34988), Me.ModelTable.Model).Key
            _containedByNameIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity(HiddenStrings.IdentityTexts.GetString(35028), Me.ModelTable.Model).Key
            _ifcFileIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity("ifcFile", Me.ModelTable.Model).Key
            _clashIdentityKey = SimpleBim.Developer.Core.Libraries.DC.Identities.GetIdentity(HiddenStrings.IdentityTexts.GetString(35068), Me.ModelTable.Model).Key
            _globalIdKey = _modelview.Cube.Identities(HiddenStrings.IdentityTexts.GetString(9268)).Key
            ' The space-boundary key comes from the IFC4 inheritance-hierarchy key for that name,
            ' which is then looked up among the cube's classifications.
            _spaceBoundaryKey = _modelview.Cube.Classifications(SimpleBim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(HiddenStrings.IdentityTexts.GetString(35088))).Key

            _projectKey = _modelview.Cube.Identities(HiddenStrings.IdentityTexts.GetString(14378)).Key
            _siteKey = _modelview.Cube.Identities(HiddenStrings.IdentityTexts.GetString(14412)).Key
            _buildingKey = _modelview.Cube.Identities(HiddenStrings.IdentityTexts.GetString(14440)).Key
            _buildingStoreyKey = _modelview.Cube.Identities(HiddenStrings.IdentityTexts.GetString(14476)).Key

            _unitDefinitionClassificationKey = SimpleBim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(HiddenStrings.IdentityTexts.GetString(35130), Me.ModelTable.Model).Key
            _fromTemplateClassificationKey = SimpleBim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(HiddenStrings.IdentityTexts.GetString(35168), Me.ModelTable.Model).Key
            _readOnlyClassificationKey = SimpleBim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(HiddenStrings.IdentityTexts.GetString(10344), Me.ModelTable.Model).Key
            ' The table's default identity and _defaultIdentitySourceKey are set only when a
            ' Belritro identity exists. Otherwise the source key stays Nothing.
            If SimpleBim.Developer.Core.Libraries.DC.Identities.TryGetBelritroIdentity(Me.ModelTable, defIdentity) Then
                Me.SetDefaultIdentity(defIdentity)
                _defaultIdentitySourceKey = defIdentity.SourceKey
            End If
            ' The five checks are independent, and any match sets the flag. For example, a table
            ' carrying _siteKey gets True, so RowFilterInternal accepts every row of it without
            ' consulting the sub-model or the engine.
            If Me.ModelTable.Identities.Contains(_projectKey) Then Me._acceptAllRowsForThisTable = True
            If Me.ModelTable.Identities.Contains(_siteKey) Then Me._acceptAllRowsForThisTable = True
            If Me.ModelTable.Identities.Contains(_buildingKey) Then Me._acceptAllRowsForThisTable = True
            If Me.ModelTable.Identities.Contains(_buildingStoreyKey) Then Me._acceptAllRowsForThisTable = True
            If Me.ModelTable.Identities.Contains(_ifcFileIdentityKey) Then Me._acceptAllRowsForThisTable = True
            ' Decides which side of the space-boundary isolation switch this table falls on in
            ' RowFilterInternal.
            If Me.ModelTable.Classifications.Contains(_spaceBoundaryKey) Then
                Me._isSpaceBoundaryTable = True
            End If

        End Sub

        ''' <summary>
        ''' Get new ColumnView from column, and set identity
        ''' </summary>
        ''' <param name="modelColumn">Model column</param>
        ''' <returns>ColumnView</returns>
        Protected Overrides Function GetNewColumn(modelColumn As SimpleBim.Developer.Core.DataCube.DataModel.ColumnBase) As SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView
            ' Out targets for the three identity lookups below. They are filled only by a
            ' successful Try call.
            Dim defIdentity As SimpleBim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
            Dim belritroIdentity As SimpleBim.Developer.Core.DataCube.Identification.SemanticIdentity = Nothing
            Dim natLangIdentity As SimpleBim.Developer.Core.DataCube.Identification.IdentityBase = Nothing

            ' Columns with a flat identity are handled first and never reach the special or
            ' template checks below. Among them, only globalId-tagged columns are dropped.
            If SimpleBim.Developer.Core.Libraries.IFC4.Identities.TryGetFlatIdentity(modelColumn, defIdentity) Then
                If IsExcludableColumn(modelColumn) Then Return Nothing
                Dim newColumnView As New SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView(Me, modelColumn)

                ' Identity precedence: a Belritro identity wins, then a natural-language one, and
                ' the flat identity is the fallback.
                If SimpleBim.Developer.Core.Libraries.DC.Identities.TryGetBelritroIdentity(modelColumn, belritroIdentity) Then
                    newColumnView.SetDefaultIdentity(belritroIdentity)

                ElseIf SimpleBim.Developer.Core.Libraries.IFC4.Identities.TryGetNaturalLanguageIdentity(modelColumn, natLangIdentity) Then
                    newColumnView.SetDefaultIdentity(natLangIdentity)
                Else
                    newColumnView.SetDefaultIdentity(defIdentity)
                End If
                Return newColumnView
            End If

            ' A column without a flat identity always gets a view if it is special, even without
            ' the template classification.
            If IsSpecialColumn(modelColumn) Then
                Return New SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView(Me, modelColumn)
            End If

            ' For a non-template column, one identity with "pholderValue" in its metadata is
            ' enough for a view. With none, Nothing is returned and the column gets no view.
            If Not modelColumn.Classifications.Contains(_fromTemplateClassificationKey) Then
                For Each iden As SimpleBim.Developer.Core.DataCube.Identification.IdentityBase In modelColumn.Identities
                    If iden.Metadata.Contains("pholderValue") Then
                        Return New SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView(Me, modelColumn)
                    End If
                Next
                Return Nothing
            End If

            ' Any template-classified column that reached this point gets a plain view with no
            ' default identity set.
            Return New SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView(Me, modelColumn)

        End Function

        ''' <summary>
        ''' Every in-scope column view gets the engine's included classification, which is the
        ''' classification the IncludeExcludeEngine filters are built around.
        ''' </summary>
        Protected Overrides Sub AfterCreateColumns(inScopeColumns As SimpleBim.Developer.Core.DataCube.DataModelView.TableViewInscopeColumnCollection)
            For Each col As SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView In inScopeColumns
                Me.ColumnClassifications.Add(IncludeExcludeEngine.IncludedClassification(_modelview.Cube), col)
            Next
        End Sub

        ''' <summary>
        ''' apply classification filter
        ''' </summary>
        Protected Function ColumnFilterInternal(ByVal item As SimpleBim.Developer.Core.DataCube.DataModelView.ColumnView, ByVal includeAll As Boolean) As Boolean
            ' When includeAll is True, the engine is bypassed and every column passes.
            If includeAll Then Return True
            Return _modelview.IncludeExcludeEngine.IsColumnViewIncluded(item)
        End Function

        ''' <summary>
        ''' apply classification filter
        ''' </summary>
        Protected Function RowFilterInternal(ByVal item As SimpleBim.Developer.Core.DataCube.DataModelView.RowView, ByVal includeAll As Boolean) As Boolean
            ' Decision order: accept-all tables pass every row. Rows outside the filtered-in
            ' sub-model fail. Under isolation only space-boundary tables pass. Otherwise
            ' space-boundary tables fail, and other tables defer to includeAll and then the
            ' engine.
            If Me._acceptAllRowsForThisTable Then Return True
            If Me._modelview.IsPartOfFilteredInSubModel(item) Then
                ' With isolation on, includeAll and the engine are ignored. A row of a
                ' space-boundary table passes, and every other row fails.
                If Me._modelview.SpaceBoundaryIsolate Then
                    If Me._isSpaceBoundaryTable Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' Without isolation, space-boundary rows are always hidden. Example: a row in
                    ' the sub-model of a non-boundary table with includeAll False is decided by
                    ' IsRowViewIncluded.
                    If Me._isSpaceBoundaryTable Then
                        Return False
                    Else
                        If includeAll Then
                            Return True
                        Else
                            Return Me._modelview.IncludeExcludeEngine.IsRowViewIncluded(item)
                        End If
                    End If
                End If
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns True exactly when the column carries _globalIdKey. It is called only for columns
        ''' that already have a flat identity.
        ''' </summary>
        Private Function IsExcludableColumn(ByVal column As SimpleBim.Developer.Core.DataCube.DataModel.ColumnBase) As Boolean

            If column.Identities.Contains(_globalIdKey) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The first checks look at the column itself, the last two at its table. So every column
        ''' of a table carrying the ifcFile or clash identity counts as special and gets a view.
        ''' </summary>
        Private Function IsSpecialColumn(ByVal column As SimpleBim.Developer.Core.DataCube.DataModel.ColumnBase) As Boolean
            If column.Identities.Contains(_containsIdentityKey) Then Return True
            If column.Identities.Contains(_containedByIdentityKey) Then Return True
            If column.Identities.Contains(_containedByTypeIdentityKey) Then Return True

            If column.Identities.Contains(_containedByNameIdentityKey) Then Return True
            If column.Classifications.Contains(_unitDefinitionClassificationKey) Then
                Return True
            End If

            If column.Table.Identities.Contains(_ifcFileIdentityKey) Then
                Return True
            End If


            If column.Table.Identities.Contains(_clashIdentityKey) Then
                Return True
            End If

            Return False


        End Function


    End Class

End Namespace
