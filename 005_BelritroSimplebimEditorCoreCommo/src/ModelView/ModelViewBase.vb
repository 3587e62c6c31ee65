' Base for model views: it looks up classifications, identities and the IFC spatial tables once
' before tables are created, then uses them for table filtering, actor appearance and
' include/exclude requests. Table filtering lets every table through while _startup is set; after
' that, spatial tables and owner history always pass, and space-boundary tables depend on isolate
' mode. Other tables depend on IncludeAll or on the include/exclude engine. Include/exclude
' requests on element rows are widened to the filtered-in rows they contain. A lazily built,
' event-invalidated set of row keys records which elements belong to sub-models toggled out, and
' subclasses hook in through HandleBeforeCreateTables and the overridable filter.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace ModelView

  Public MustInherit Class ModelViewBase
    Inherits Developer.Core.DataCube.DataModelView.ModelView

#Region "Private Declarations"

    Protected Const CONFIGURATION_PREFIX_PROPERTYGRID As String = "PROPGRID"
    Protected Const CONFIGURATION_PREFIX_PROPERTYEDITOR As String = "PROPEDIT"
    Protected Const CONFIGURATION_PREFIX_3D2 As String = "3D2"
    Protected Const CONFIGURATION_PREFIX_3D1 As String = "3D1"
    Protected Const CONFIGURATION_PREFIX_SHOWINFO As String = "SHOWINFO"
    Protected Const CONFIGURATION_VALUE_INITIALISOLATION As String = "INITIALISOLATION"

    ''' <summary>
    ''' Read by HandleTableFilterBase when IncludeAll is False, and cleared on dispose.
    ''' </summary>
    Private _includeExcludeEngine As IncludeExcludeEngine
    ''' <summary>
    ''' Added to or removed from whole tables by ExcludeSpaceBoundaries; while it is Nothing that
    ''' method changes nothing.
    ''' </summary>
    Private _excludeActorsClassification As ClassificationBase
    ''' <summary>
    ''' Rows with this classification are the only ones whose contained rows are pulled into
    ''' include/exclude requests.
    ''' </summary>
    Protected _elementClassification As ClassificationBase
    ''' <summary>
    ''' When an actor's pick candidates include a row with this classification, that row's
    ''' appearance replaces the base colour and transparency.
    ''' </summary>
    Protected _subElementClassification As ClassificationBase
    Protected _typeClassification As ClassificationBase

    ''' <summary>
    ''' Compared against table classifications to recognise IfcRelSpaceBoundary tables.
    ''' </summary>
    Protected _spaceBoundaryClassificationKey As String
    Private _containsIdentity As SemanticIdentity
    Private _containedByIdentity As SemanticIdentity

    ''' <summary>
    ''' Held so HandleTableFilterBase can find the spatial tables by reference identity, not by
    ''' name.
    ''' </summary>
    Private _IfcProjectTable As Table
    Private _IfcSiteTable As Table
    Private _IfcBuildingTable As Table
    Private _IfcBuildingStoreyTable As Developer.Core.DataCube.DataModel.Table
    ''' <summary>
    ''' While True, TableFilter returns True for every table before any other check.
    ''' </summary>
    Private _startup As Boolean

    Private _excludedSubModelClassification As ClassificationBase
    ''' <summary>
    ''' Keys of rows declared by toggled-out sub-models; Nothing means the set is stale and is
    ''' rebuilt on next use.
    ''' </summary>
    Private _filteredOutSubModelElements As HashSet(Of Integer)


#End Region

    ''' <summary>
    ''' Resolves every lookup before the base creates tables, so TableFilter and GetNewTable can
    ''' read these fields.
    ''' </summary>
    Protected Overrides Sub BeforeCreateTables()
      MyBase.BeforeCreateTables()

#Region "Navigation"

      _startup = True
      Classifications.GetClassificationIdentity("NAVIGATIONREPRESENTATION", Model)

#End Region

      _excludeActorsClassification = Classifications.GetClassificationIdentity("Belritro.Simplebim.ExcludeActorsToggle", Model)
      _elementClassification = Classifications.GetClassificationIdentity("Belritro.Simplebim.ElementTreeView", Model)
      _subElementClassification = Classifications.GetClassificationIdentity("Belritro.Simplebim.SubElementTreeView", Model)
      _typeClassification = TryCast(Classifications.GetClassificationIdentity("Belritro.Simplebim.TypeTreeView", Model), ClassificationBase)
      _spaceBoundaryClassificationKey = Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcRelSpaceBoundary")

      _IfcProjectTable = Model.Tables("IfcProject")
      _IfcSiteTable = Model.Tables("IfcSite")

      _IfcBuildingTable = Model.Tables("IfcBuilding")

      _IfcBuildingStoreyTable = Model.Tables("IfcBuildingStorey")

      _containsIdentity = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("ContainsIdentificationList", Model)
      _containedByIdentity = Identities.GetIdentity("ContainedByIdentificationList", Model)

      _excludedSubModelClassification = Classifications.GetClassification("Belritro.Simplebim.FilterOutLinkedIfcRowToggle", Model)
      ' Called last so an override sees every field above already resolved.
      HandleBeforeCreateTables()
    End Sub

    Protected Overrides Function GetNewTable(ByVal modelTable As DataModel.Table) As TableView
      ' Tables with neither a Belritro identity nor an IfcRoot identity get no view.
      If Not Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.HasBelritroIdentity(modelTable) Then
        If Not modelTable.Identities.Contains("IfcRoot") Then
          Return Nothing
        End If
      End If
      Return New TableViewBase(Me, modelTable)
    End Function


    ''' <summary>
    ''' Pass-through to HandleTableFilterBase, using the subclass's IncludeAll as the fallback
    ''' decision.
    ''' </summary>
    Protected Overrides Function TableFilter(ByVal item As TableView) As Boolean
#Region "Navigation"
      If _startup Then
        Return True
      End If
#End Region

      Return HandleTableFilterBase(item, IncludeAll)
    End Function

    ''' <summary>
    ''' This view offers no drag solver.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultDragSolver As Developer.Core.DataCube.Query.DragSolver
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Scans every pick candidate row for the actor. The last one with the sub-element
    ''' classification supplies the colour, even if that row has no colour of its own, in which case
    ''' False is returned. Only when no candidate qualifies does the base lookup decide.
    ''' </summary>
    Public Overrides Function TryGetActor3DColor(ByVal actorKey As Actor3DKey, ByRef color As Color) As Boolean
      Dim OverridingRows = GetPickCandidateRows(actorKey.Value)
      Dim FoundOverridingRowView As Boolean = False
      Dim overridingRowView As DataModelView.RowView = Nothing
      For Each row In OverridingRows
        '' Try to find a row classified at Subelement Level. If found then do not override.
        If row.Table.RowClassifications.HasClassification(_subElementClassification, row) Then
          overridingRowView = row
          FoundOverridingRowView = True
        End If
      Next

      If FoundOverridingRowView Then
        Return overridingRowView.TryGetAppearance3DColor(color)
      End If

      Return MyBase.TryGetActor3DColor(actorKey, color)
    End Function

    ''' <summary>
    ''' Same selection as TryGetActor3DColor, applied to transparency.
    ''' </summary>
    Public Overrides Function TryGetActor3DTransparency(ByVal actorKey As Actor3DKey, ByRef transparency As Developer.Core.DataCube.ReferenceGeometry.Transparency) As Boolean
      Dim OverridingRows = GetPickCandidateRows(actorKey.Value)
      Dim FoundOverridingRowView As Boolean = False
      Dim overridingRowView As DataModelView.RowView = Nothing

      For Each row In OverridingRows
        '' Try to find a row classified at Subelement Level. If found then do not override.
        If row.Table.RowClassifications.HasClassification(_subElementClassification, row) Then
          overridingRowView = row
          FoundOverridingRowView = True
        End If
      Next

      If FoundOverridingRowView Then
        Return overridingRowView.TryGetAppearance3DTransparency(transparency)
      End If

      Return MyBase.TryGetActor3DTransparency(actorKey, transparency)
    End Function

    Protected Overrides Sub BeforeDispose()
      MyBase.BeforeDispose()
      _includeExcludeEngine = Nothing
    End Sub

    ''' <summary>
    ''' Default accepts every table; subclasses may narrow it.
    ''' </summary>
    Protected Overridable Function HandleTableFilter(ByVal item As TableView) As Boolean
      Return True
    End Function

    Protected Overridable Sub HandleBeforeCreateTables()
    End Sub

    Protected Overridable Sub HandleAfterCreateTables()
    End Sub

    ''' <summary>
    ''' After the base handles the request, widens include, exclude and not-decided requests. For
    ''' each requested element row whose table has a Contains column with values, every referenced
    ''' row that is filtered in is merged into the collection. The merged collection is handed back
    ''' through ByRef, so the caller classifies the widened set. Example: one element containing two
    ''' filtered-in parts turns a one-row request into three rows. Other classifications leave rows
    ''' untouched.
    ''' </summary>
    Protected Overrides Sub AddRowViewClassificationRequested(ByVal classification As ClassificationBase, ByRef rows As IEnumerable(Of RowView))

      MyBase.AddRowViewClassificationRequested(classification, rows)

      Dim rowsChanged = New DataModelView.RowViewCollection
      Dim relations As Query.RowCollection = Nothing
      Dim relatedFilteredInRow As DataModelView.RowView = Nothing
      If classification.Key = IncludeExcludeEngine.IncludedClassification(Cube).Key OrElse classification.Key = IncludeExcludeEngine.ExcludedClassification(Cube).Key OrElse classification.Key = IncludeExcludeEngine.NotDecidedYetClassification(Cube).Key Then
        For Each rowView In rows
          'find relation

          Dim typeoftable = rowView.Table
          Dim containsColumn = typeoftable.ModelTable.Columns(_containsIdentity.Key)
          Dim ContainedByColumn = typeoftable.ModelTable.Columns(_containedByIdentity.Key)
          If rowView.Table.RowClassifications.HasClassification(_elementClassification, rowView) AndAlso containsColumn IsNot Nothing AndAlso containsColumn.HasValues AndAlso rowView.ModelRow.Helper.TryGetReferencedRows(containsColumn, relations) Then

            For Each relatedRow In relations
              If MyBase.TryGetFilteredInRow(relatedRow.Reference, relatedFilteredInRow) Then
                rowsChanged.Add(relatedFilteredInRow)
              End If
            Next
          End If

        Next
        ' Only replaces the caller's collection when something was added, so plain requests keep
        ' their original object.
        If rowsChanged.Count > 0 Then
          Dim newrows = New DataModelView.RowViewCollection(rows)
          newrows.Merge(rowsChanged)
          rows = newrows

        End If
      End If

    End Sub

    ''' <summary>
    ''' Mirror of AddRowViewClassificationRequested for removals: contained filtered-in rows of
    ''' element rows are merged in, so removing a classification from an element also removes it
    ''' from its parts.
    ''' </summary>
    Protected Overrides Sub RemoveRowViewClassificationRequested(ByVal classification As ClassificationBase, ByRef rows As IEnumerable(Of RowView))

      MyBase.RemoveRowViewClassificationRequested(classification, rows)

      Dim rowsChanged = New DataModelView.RowViewCollection
      Dim relations As Query.RowCollection = Nothing
      Dim relatedFilteredInRow As RowView = Nothing
      If classification.Key = IncludeExcludeEngine.IncludedClassification(Cube).Key OrElse classification.Key = IncludeExcludeEngine.ExcludedClassification(Cube).Key OrElse (classification.Key = IncludeExcludeEngine.NotDecidedYetClassification(Cube).Key) Then
        For Each rowView In rows
          'find relation

          Dim ContainsColumn = rowView.Table.ModelTable.Columns(_containsIdentity.Key)
          Dim ContainedByColumn = rowView.Table.ModelTable.Columns(_containedByIdentity.Key)
          If rowView.Table.RowClassifications.HasClassification(_elementClassification, rowView) AndAlso ContainsColumn IsNot Nothing AndAlso ContainsColumn.HasValues AndAlso rowView.ModelRow.Helper.TryGetReferencedRows(ContainsColumn, relations) Then

            For Each relatedRow In relations
              If MyBase.TryGetFilteredInRow(relatedRow.Reference, relatedFilteredInRow) Then

                rowsChanged.Add(relatedFilteredInRow)
              End If
            Next
          End If

        Next
        If rowsChanged.Count > 0 Then
          Dim newrows = New DataModelView.RowViewCollection(rows)
          newrows.Merge(rowsChanged)
          rows = newrows
        End If
      End If
    End Sub


    ''' <summary>
    ''' Chooses the default column by the table's source key. A key with no case here leaves the
    ''' table's default column as it was.
    ''' </summary>
    Private Sub SetDefaultColumnsForTables(ByRef table As TableView)

      Select Case table.Identities.SourceIdentity.SourceKey
        Case "IfcProject"
          SetDefaultColumn(table, "Name")
        Case "IfcSite"
          SetDefaultColumn(table, "Name")
        Case "IfcBuilding"
          SetDefaultColumn(table, "Name")
        Case "IfcBuildingStorey"
          SetDefaultColumn(table, "Name")
        Case "IfcSpace"
          SetDefaultColumn(table, "Name")
        Case "PickLayer", "IfcSpatialStructureElement"
          SetDefaultColumn(table, "NAMESTORETTITEL")
        Case "IfcProduct"
          SetDefaultColumn(table, "Name")
        Case "ProductsAndTypes"
          SetDefaultColumn(table, "Productidentifier")
        Case "IfcRelSpaceBoundary"
          SetDefaultColumn(table, "Name")
        Case "particpants"
          SetDefaultColumn(table, "Name")
        Case "IfcGroup"
          SetDefaultColumn(table, "Name")
        Case "IfcProductDefinitionShape"
          SetDefaultColumn(table, "Name")
        Case "IfcMaterialDefinition"
          SetDefaultColumn(table, "Name")
        Case "products and types"
          SetDefaultColumn(table, "Productidentifier")
        Case "classesandtypes"
          SetDefaultColumn(table, "Name")
        Case "IfcClassificationNotation"
          SetDefaultColumn(table, "Source")
        Case "DimensionLayer"
          SetDefaultColumn(table, "Name")
        Case "IfcFurnishingElement"
          SetDefaultColumn(table, "Name")
        Case "IfcFurnitureType"
          SetDefaultColumn(table, "Name")
        Case "IfcElementType"
          SetDefaultColumn(table, "Name")
        Case "IfcIdentifier"
          SetDefaultColumn(table, "Contents")
        Case "IfcText"
          SetDefaultColumn(table, "Contents")

        Case "IfcOwnerHistory"
          SetDefaultColumn(table, "ChangeAction")

      End Select
    End Sub

    ''' <summary>
    ''' Sets the default only when the column is filtered in and actually holds values; otherwise
    ''' the earlier default stays.
    ''' </summary>
    Private Sub SetDefaultColumn(ByVal table As TableView, ByVal identitykey As String)
      Dim firstcolumnToshow As ColumnView = table.FilteredInColumns(identitykey)

      If firstcolumnToshow IsNot Nothing AndAlso firstcolumnToshow.ModelColumn.HasValues Then
        table.DefaultColumn = firstcolumnToshow
      End If
    End Sub

#Region "Excludes"
    Protected Sub AddInClassification(ByVal table As TableView)
      table.RowClassifications.Add(IncludeExcludeEngine.IncludedClassification(Cube))
    End Sub
    Protected Sub AddOutClassification(ByVal table As TableView)
      table.RowClassifications.Add(IncludeExcludeEngine.ExcludedClassification(Cube))
    End Sub

    ''' <summary>
    ''' Only in-scope rows with reference geometry that has at least one actor get the not-decided
    ''' classification; rows without geometry are skipped.
    ''' </summary>
    Protected Sub AddNotDecidedClassification(ByVal table As TableView)
      For Each rowView As RowView In table.InScopeRows
        If Not rowView.HasReferenceGeometry3D Then
          Continue For
        Else
          If rowView.ModelRow.ReferenceGeometry3D.ActorCount > 0 Then
            table.RowClassifications.Add(IncludeExcludeEngine.NotDecidedYetClassification(Cube), rowView)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' With Exclude True, space-boundary tables get the exclude-actors classification and all other
    ''' in-scope tables lose it; with False the assignment is reversed. Returns False and changes
    ''' nothing when that classification was not resolved.
    ''' </summary>
    Protected Friend Function ExcludeSpaceBoundaries(ByVal Exclude As Boolean) As Boolean

      If _excludeActorsClassification IsNot Nothing Then
        For Each t In InScopeTables
          If Exclude Then
            If t.Classifications.Contains(_spaceBoundaryClassificationKey) Then

              t.Classifications.Add(_excludeActorsClassification)
            Else
              t.Classifications.Remove(_excludeActorsClassification)
            End If
          Else
            If t.Classifications.Contains(_spaceBoundaryClassificationKey) Then
              t.Classifications.Remove(_excludeActorsClassification)
            Else
              t.Classifications.Add(_excludeActorsClassification)
            End If

          End If
        Next

        Return True
      End If
      Return False
    End Function

#End Region

    ''' <summary>
    ''' Order matters: the project, site, building and storey tables and owner history are checked
    ''' before isolate mode, so they stay visible while space boundaries are isolated. Example: with
    ''' isolate on, a storey table returns True at the second branch, a wall table reaches the
    ''' isolate branch and returns False, and a space-boundary table returns True. With isolate off,
    ''' space-boundary tables are always hidden. Other tables pass when includeAll is True, and
    ''' otherwise only if the engine finds included rows.
    ''' </summary>
    Protected Overridable Function HandleTableFilterBase(ByVal item As TableView, ByVal includeAll As Boolean) As Boolean
      If item.ModelTable Is _IfcProjectTable Then
        Return True

      ElseIf item.ModelTable Is _IfcSiteTable OrElse item.ModelTable Is _IfcBuildingTable OrElse item.ModelTable Is _IfcBuildingStoreyTable Then
        Return True
      ElseIf item.Identities.Contains("IfcrootOwnerHistory") Then
        Return True
      ElseIf Me.SpaceBoundaryIsolate Then

        If item.Classifications.Contains(_spaceBoundaryClassificationKey) Then
          Return True
        Else
          Return False
        End If
      ElseIf item.Classifications.Contains(_spaceBoundaryClassificationKey) Then
        Return False
      ElseIf includeAll Then
        Return True
      Else
        Return _includeExcludeEngine.TableViewHasIncludedRows(item)
      End If

    End Function

#Region "Properties"

    ''' <summary>
    ''' Supplied by each subclass and passed to HandleTableFilterBase as its final fallback.
    ''' </summary>
    Public MustOverride ReadOnly Property IncludeAll As Boolean
    Public Property SpaceBoundaryExport As Boolean
    Protected _spaceBoundaryIsolate As Boolean
    Public Property SpaceBoundaryIsolate As Boolean
      Get
        Return _spaceBoundaryIsolate
      End Get
      Set(value As Boolean)
        _spaceBoundaryIsolate = value
      End Set
    End Property

    Public ReadOnly Property IncludeExcludeEngine As IncludeExcludeEngine
      Get
        Return Me._includeExcludeEngine
      End Get
    End Property

#End Region

    ''' <summary>
    ''' True when at least one in-scope row of the table carries the included classification.
    ''' </summary>
    Protected Function IsIncludedTable(ByVal table As TableView) As Boolean
      If table.RowClassifications.HasClassifiedInScopeRows(IncludeExcludeEngine.IncludedClassification(Cube)) Then
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Invalidates the sub-model cache and signals a configuration change at most once per batch,
    ''' stopping at the first relevant event.
    ''' </summary>
    Private Sub ModelViewBase_ModelViewChanged(ByVal source As DataModelView.ModelView, ByVal e As ModelViewChangeEventArgs)
      For Each args In e.ModelViewChangeEvents
        If IsRelevantRowClassificationChange(args) Then
          _filteredOutSubModelElements = Nothing
          MyBase.ModelViewConfigurationChanged()
          Return
        End If
      Next
    End Sub

    ''' <summary>
    ''' Single-event counterpart of the batch handler above.
    ''' </summary>
    Private Sub ModelViewEditorBase_RowClassificationChanged(ByVal source As DataModelView.ModelView, ByVal e As DataModelView.RowViewClassificationEventArgs)
      If IsRelevantRowClassificationChange(e) Then
        _filteredOutSubModelElements = Nothing

        MyBase.ModelViewConfigurationChanged()
      End If
    End Sub

    ''' <summary>
    ''' Relevant means a row classification event for the filter-out toggle, compared by reference.
    ''' At least one affected row must come from a table with the IfcRoot identity.
    ''' </summary>
    Private Function IsRelevantRowClassificationChange(ByVal e As EventArgs) As Boolean
      If Not TypeOf e Is RowViewClassificationEventArgs Then
        Return False
      End If

      Dim Rce As RowViewClassificationEventArgs = CType(e, RowViewClassificationEventArgs)

      If Not Rce.Classification Is _excludedSubModelClassification Then
        Return False
      End If

      Dim result As Boolean = False
      For Each row In Rce.Rows
        If row.Table.Identities.Contains("IfcRoot") Then
          result = True
          Exit For
        End If
      Next

      Return result
    End Function

    Private ReadOnly Property FilteredOutSubModelClassification As Identification.ClassificationBase
      Get
        Return _excludedSubModelClassification
      End Get
    End Property

    ''' <summary>
    ''' Rows whose key is absent from the filtered-out set count as part of a filtered-in sub-model.
    ''' With an empty set, every row qualifies.
    ''' </summary>
    Friend Function IsPartOfFilteredInSubModel(ByVal item As RowView) As Boolean
      UpdateFilteredOutSubModelElementsIfNeeded()
      Return Not _filteredOutSubModelElements.Contains(item.Key.Value)
    End Function

    ''' <summary>
    ''' Rebuilds only when the set was invalidated; otherwise returns the cached set at once.
    ''' </summary>
    Private Sub UpdateFilteredOutSubModelElementsIfNeeded()
      If _filteredOutSubModelElements IsNot Nothing Then
        Return
      End If

      ' Created before the IfcRoot check, so a view without an IfcRoot table caches an empty set
      ' and does not retry until the next invalidation.
      _filteredOutSubModelElements = New HashSet(Of Integer)

      Dim IfcRoot As TableView = InScopeTables("IfcRoot")
      If IfcRoot Is Nothing Then
        Return
      End If

      ' Collect all elements conform IfcRelDeclares and are therefore part of a ReferencedModel
      Dim referencedObjects As DataModel.CellValues.ReferenceValueList = Nothing
      ' Only IfcRoot rows carrying the filter-out toggle contribute. The rows referenced through
      ' their IfcRelDeclares list are added by key, and duplicates collapse in the HashSet.
      For Each row In IfcRoot.InScopeRows
        If Not row.Table.RowClassifications.HasClassification(FilteredOutSubModelClassification, row) Then
          Continue For
        End If

        If row.ModelRow.Helper.TryGetReferenceValueList("IfcRelDeclares", referencedObjects) Then
          Dim related As DataModel.CellValues.ReferenceValue
          For Each related In referencedObjects
            _filteredOutSubModelElements.Add(related.RowKeyValue)
          Next
        End If
      Next
    End Sub
  End Class

End Namespace
