' Assigns a named 3D appearance, a colour plus a transparency, to every table in a model that
' carries 3D reference geometry, as a layer module driven through Process. Process first resolves
' several classification keys from the model's cube, then registers a fixed palette of named
' appearances, then walks the tables and picks a palette name for each. The choice tests the
' resolved classifications in a fixed order and otherwise falls back on the table's source key.
' The resolved keys live in instance fields that these steps share, so the lookup must run before
' any table is coloured.
#Region "Imports"

Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Progress

#End Region

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    ''' <summary>
    ''' Each palette name that GetTableDefaultAppearance can return is registered by AddAppearance,
    ''' so every table override points at an appearance added in the same run.
    ''' </summary>
    Public NotInheritable Class IFCBasicObjectColorsLayer
        Implements ILayerModule, IWithProgressReporting

#Region "Private Fields"

        ''' <summary>
        ''' Keys are only assigned when the matching classification exists and are never cleared, so
        ''' on a reused instance a key missing from a later model keeps the value found in an
        ''' earlier one.
        ''' </summary>
        Private _classificationKeyForGeometry As ClassificationKey
        Private _objectTypesClassificationKey As ClassificationKey
        ''' <summary>
        ''' Resolved from an inheritance hierarchy key rather than a model hierarchy key, unlike the
        ''' two keys above.
        ''' </summary>
        Private _windowOrDoorElementTypeClassificationKey As ClassificationKey
        Private _wallElementTypeClassificationKey As ClassificationKey
        Private _wallOrColumnElementTypeClassificationKey As ClassificationKey
        Private _ifcTypes As List(Of String)

#End Region

#Region "Implementation of IWithProgress"

        ''' <summary>
        ''' Of the four progress events, only this one is raised in this class, once per Process
        ''' call.
        ''' </summary>
        Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted

        Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted

        Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Order matters: keys must be resolved before tables are classified, and palette names
        ''' registered before tables refer to them.
        ''' </summary>
        Public Sub Process(model As Model) Implements ILayerModule.Process
            ' A model without the Tables.Identifier table is left untouched and no progress is
            ' reported.
            If Not model.Tables.Contains(Tables.Identifier) Then
                Exit Sub
            End If

            RaiseEvent ProgressInfoChanged(ProgressInfo.FromCurrentMethod)

            FindClassificationKeys(model)
            AddAppearance(model)
            SetAppearancesForReferenceGeometry(model)
        End Sub

#End Region

#Region "Public Properties"


        ''' <summary>
        ''' Text shown for the module; it does not affect processing.
        ''' </summary>
        Public ReadOnly Property Description As String Implements ILayerModule.Description
            Get
                Return "Sets basic object (table, reference geometry, representation item) colors, based on IFC Types. Ensures that all major object types are visible, in a correct color."
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A new Guid is built from the same literal on each call, so the module identity stays
        ''' stable across calls and instances.
        ''' </summary>
        Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
            Get
                Return New Guid("23c55d43-d02d-4550-aa44-c936ddea0035")
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ILayerModule.Name
            Get
                Return "IFC Basic Object Colors (IFC2x3 Types)"
            End Get
        End Property

        ''' <summary>
        ''' No progress sections are declared, so callers receive Nothing here.
        ''' </summary>
        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "Primitives"

        ''' <summary>
        ''' Applies one appearance per table, not per row; tables without 3D reference geometry keep
        ''' whatever appearance they had.
        ''' </summary>
        Private Sub SetAppearancesForReferenceGeometry(ByRef model As Model)
            For Each table As Table In model.Tables
                If table.HasReferenceGeometry3D Then
                    table.SetAppearance3DOverride(GetTableDefaultAppearance(table))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each lookup is guarded by Contains, so a classification absent from the cube leaves its
        ''' field unchanged instead of failing.
        ''' </summary>
        Private Sub FindClassificationKeys(ByRef model As Model)
            Dim searchKey As String

            searchKey = Classifications.GetModelHierarchyKey("StrukturaGL_SK")
            If model.Cube.Classifications.Contains(searchKey) Then
                _classificationKeyForGeometry = model.Cube.Classifications.Item(searchKey).Key
            End If

            searchKey = Classifications.GetModelHierarchyKey(ConstantsLocal.LAYER_OBJECT_TYPES)
            If model.Cube.Classifications.Contains(searchKey) Then
                _objectTypesClassificationKey = model.Cube.Classifications.Item(searchKey).Key
            End If

            '  klasifikaciniai laukai

            Const windowAndDoorCdos = "C.DoorOf;C.WindowOf"
            ' The constant is spliced into a bracketed suffix, giving
            ' "R_LAYER_ElementTypes_O[C.DoorOf;C.WindowOf]" as the name passed to
            ' GetInheritanceHierarchyKey.
            searchKey = Classifications.GetInheritanceHierarchyKey("R_LAYER_ElementTypes_O[" + windowAndDoorCdos + "]")
            If model.Cube.Classifications.Contains(searchKey) Then
                _windowOrDoorElementTypeClassificationKey = model.Cube.Classifications.Item(searchKey).Key
            End If

            searchKey = Classifications.GetInheritanceHierarchyKey("R_LAYER_ElementTypes")
            If model.Cube.Classifications.Contains(searchKey) Then
                _wallElementTypeClassificationKey = model.Cube.Classifications.Item(searchKey).Key
            End If

            searchKey = Classifications.GetInheritanceHierarchyKey("R_LAYER_ElementTypes")
            If model.Cube.Classifications.Contains(searchKey) Then
                _wallOrColumnElementTypeClassificationKey = model.Cube.Classifications.Item(searchKey).Key
            End If

        End Sub

        ''' <summary>
        ''' Gives each row the default of its table, but only where the row has no override yet, so
        ''' row-level choices made earlier are kept; a Nothing table is skipped.
        ''' </summary>
        Private Sub FillArrayForTable(ByRef model As Model, ByRef table As Table)
            If table IsNot Nothing Then

                For Each row As Row In table.Rows
                    If Not row.HasAppearance3DOverride Then
                        row.SetAppearance3DOverride(GetTableDefaultAppearance(table))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns a palette name, not a colour; the colour comes from the entry registered under
        ''' that name in AddAppearance.
        ''' </summary>
        Private Function GetTableDefaultAppearance(table As Table) As String
            Dim hash As String
            Dim result As String

            ' Classification tests run in this order and the first match wins, so a table carrying
            ' several of these classifications gets the colour of the earliest one tested.
            If table.Classifications.Contains(_classificationKeyForGeometry) Then
                result = "Store"
            ElseIf table.Classifications.Contains(_objectTypesClassificationKey) Then
                result = "Surface"
            ElseIf table.Classifications.Contains(_windowOrDoorElementTypeClassificationKey) Then
                result = "Store"
            ElseIf table.Classifications.Contains(_wallElementTypeClassificationKey) Then
                result = "Store"
            ElseIf table.Classifications.Contains(_wallOrColumnElementTypeClassificationKey) Then
                result = "Line"
            Else
                ' Reached only when none of the five classification keys is on the table; the
                ' table's source key then selects the name.
                hash = table.SourceIdentity.SourceKey

                ' Several source keys share a name: for example, a table whose source key equals
                ' Tables.SpacesY, RoomsY or AreasY gets "Space", which is drawn LightPink at
                ' Transparent50.
                Select Case hash
                    Case Tables.FinishesY
                        result = "Coverings"

                    Case Tables.CoveringsY
                        result = "Coverings"

                    Case Tables.FacetsY
                        result = "Facets"

                    Case Tables.GroupsY
                        result = "Groups"

                    Case Tables.VerticesY
                        result = "Vertices"

                    Case Tables.PointsY
                        result = "Vertices"

                    Case Tables.CartesianPointsY
                        result = "Vertices"

                    Case Tables.EdgesY
                        result = "Edges"

                    Case ConstantsLocal.LAYER_ELEMENTS
                        result = "Document"

                    Case ConstantsLocal.LAYER_OBJECTS
                        result = "Document"

                    Case Tables.EntryTypesY
                        result = "Entries"

                    Case Tables.DocumentsY
                        result = "Document"

                    Case Tables.MappedItemsY
                        result = "Groups"

                    Case Tables.FamilyTypesY
                        result = "Families"

                    Case Tables.ZonesY
                        result = "Groups"

                    Case ConstantsLocal.LAYER_DOCUMENTS
                        result = "Document"

                    Case Tables.FeaturesY
                        result = "Features"

                    Case Tables.CurvesY
                        result = "Line"

                    Case Tables.SurfacesY
                        result = "Surface"

                    Case Tables.FacesY
                        result = "Surface"

                    Case Tables.StoreY
                        result = "Store"

                    Case Tables.ProjectsY
                        result = "Document"

                    Case Tables.EntriesY
                        result = "Entries"

                    Case Tables.SpacesY
                        result = "Space"

                    Case Tables.RoomsY
                        result = "Space"

                    Case Tables.AreasY
                        result = "Space"

                    Case Tables.StoreysY
                        result = "Store"

                    ' Any source key not listed falls back to "Families", drawn LightGray and
                    ' opaque, so no table is left without an appearance.
                    Case Else
                        result = "Families"
                End Select
            End If

            Return result
        End Function

        ''' <summary>
        ''' Registers thirteen named appearances in the cube; the names here must match the strings
        ''' returned by GetTableDefaultAppearance exactly, as they are linked only by name.
        ''' </summary>
        Private Sub AddAppearance(ByRef model As Model)
            model.Cube.Appearances3D.Add("Store", Drawing.Color.SteelBlue, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Surface", Drawing.Color.LawnGreen, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Line", Drawing.Color.Peru, ReferenceGeometry.TransparencyType.Opaque)

            model.Cube.Appearances3D.Add("Document", Drawing.Color.LightSteelBlue, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Features", Drawing.Color.PeachPuff, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Coverings", Drawing.Color.Cornsilk, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Facets", Drawing.Color.Moccasin, ReferenceGeometry.TransparencyType.Opaque)

            ' Groups and Edges share LightSkyBlue, but groups are drawn at Transparent25 while
            ' edges stay opaque.
            model.Cube.Appearances3D.Add("Groups", Drawing.Color.LightSkyBlue, ReferenceGeometry.TransparencyType.Transparent25)
            model.Cube.Appearances3D.Add("Edges", Drawing.Color.LightSkyBlue, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Vertices", Drawing.Color.Wheat, ReferenceGeometry.TransparencyType.Opaque)
            model.Cube.Appearances3D.Add("Entries", Drawing.Color.SeaGreen, ReferenceGeometry.TransparencyType.Opaque)

            model.Cube.Appearances3D.Add("Families", Drawing.Color.LightGray, ReferenceGeometry.TransparencyType.Opaque)
            ' Space and Groups are the only two entries here that are not opaque.
            model.Cube.Appearances3D.Add("Space", Drawing.Color.LightPink, ReferenceGeometry.TransparencyType.Transparent50)

        End Sub

#End Region

    End Class
End Namespace
