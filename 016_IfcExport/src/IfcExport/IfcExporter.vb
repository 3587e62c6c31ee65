' Reads export switches from a module configuration into flag and text fields of the IFC exporter,
' and decides row by row whether a model view row is handed to ExportRowView. LoadModelOptions
' fills the option fields. The Option Getters expose some of those fields read-only to other code.
' RefreshElementCount stores a handle built from the model handle, and ProcessRowEntry consults
' _instanceIds before exporting. The many table, column, identity and cache fields are state
' shared across the partial class. In this file only _model and _instanceIds among them are read,
' so _model must be assigned before LoadModelOptions runs with the layer-set option present.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Units

Namespace IfcExport
    Partial Friend NotInheritable Class IfcExporter
        ''' <summary>
        ''' Type codes for attribute values, one distinct value from 1 to 11 per kind, so a code
        ''' read back identifies exactly one kind.
        ''' </summary>
        Private Const sdaiADB As Long = 1
        Private Const sdaiAGGR As Long = 2
        Private Const sdaiBINARY As Long = 3
        Private Const sdaiBOOLEAN As Long = 4
        Private Const sdaiENUM As Long = 5
        Private Const sdaiINSTANCE As Long = 6
        Private Const sdaiINTEGER As Long = 7
        Private Const sdaiLOGICAL As Long = 8
        Private Const sdaiREAL As Long = 9
        Private Const sdaiSTRING As Long = 10
        Private Const sdaiUNICODE As Long = 11

        Private Const UserDefinedMarker As String = "USERDEFINED"
        Private Const NotDefinedMarker As String = "NOTDEFINED"

        Private Const AuthorAndLicenseKey As String = "ModelAuthorAndLicenseData"
        Private Const ModelInfoPsetName As String = "ePset_ModelInfo"

        Private _cube As Cube
        Private _model As Model
        Private _modelView As ModelView

        Private ExportOptions As ExportConfiguration.DecubifierConfiguration
        Private _ifcVersion As IfcVersion

        ''' <summary>
        ''' Looked up by a row view's KeyValue in ProcessRowEntry; while the filter is active, a key
        ''' already present here means that row is not exported again.
        ''' </summary>
        Private _instanceIds As KeyRangeDictionary(Of Long)
        Private AttributeGroups As ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))
        Private PropertyNameMap As Dictionary(Of String, String)
        Private PropertyUnits As Dictionary(Of String, String)

        Private _rowStates As Dictionary(Of RowView, IdentitySets.IdentitySet)

        ''' <summary>
        ''' These lookups are keyed by Point3D values, so a hit depends entirely on how Point3D
        ''' defines equality and hashing.
        ''' </summary>
        Private ClassIdMap As ChainedBigDictionary(Of Geometry.Point3D, Long)
        Private DoubleKeyCache As ChainedBigDictionary(Of Geometry.Point3D, Long)
        Private GeometryItemIds As ChainedBigDictionary(Of ReferenceGeometryItemKey, Long)

        Private RowLinks As ChainedBigDictionary(Of Row, RowEntries.RowEntry)

        Private RowFlagMap As ChainedBigDictionary(Of Row, Boolean)

        Private GeometryItemIndex As ChainedBigDictionary(Of ReferenceGeometryItemKey, Integer)

        Private CellsByRow As ChainedBigDictionary(Of Row, Dictionary(Of ColumnKey, Cell))

        Private PrimaryClassKey As ClassificationKey

        Private NamedClass As NamedClassification

        Private BaseClass As ClassificationBase
        Private Classification As ClassificationBase
        Private TertiaryClass As ClassificationBase
        Private UnitClassKey As ClassificationKey
        Private ClassKey As ClassificationKey
        Private ElementClassKey As ClassificationKey

        Private SpaceClassKey As ClassificationKey
        Private ZoneClassKey As ClassificationKey

        Private MainTable As Table

        Private SiteTable As Table
        Private BuildingTable As Table
        Private StoreyTable As Table
        Private SpaceTable As Table
        Private ElementTable As Table
        Private WallTable As Table
        Private SlabTable As Table
        Private DoorTable As Table
        Private WindowTable As Table
        Private BeamTable As Table
        Private ColumnTable As Table
        Private RoofTable As Table
        Private StairTable As Table

        Private RailingTable As Table
        Private ClassificationRoot As ClassificationBase

        Private PropertyTable As Table
        Private QuantityTable As Table
        Private MaterialTable As Table
        Private LayerSetTable As Table

        Private ColourTable As Table

        Private PresentationTable As Table

        Private LayerTable As Table

        Private ClassTable As Table
        Private UnitTable As Table
        Private ValueTable As Table
        Private TextTable As Table
        Private ReferenceTable As Table
        Private OwnerTable As Table
        Private HistoryTable As Table
        Private ApprovalTable As Table
        Private ScheduleTable As Table

        Private CostTable As Table
        Private ExemptTable As Table
        Private SkipTableA As Table
        Private ActorTable As Table

        Private DocumentTable As Table
        Private DocumentInfoTable As Table
        Private LinkTable As Table
        Private GroupTable As Table
        Private SetTable As Table
        Private ListTable As Table
        Private IndexTable As Table
        Private SortTable As Table
        Private FilterTable As Table
        Private SummaryTable As Table

        Private RelatedRefs As Columns.ReferenceColumn

        Private FlagColumn As Columns.BooleanColumn
        Private NameColumn As Columns.StringColumn
        Private MeasureColumn As Columns.DoubleColumn
        Private ScaleColumn As Columns.DoubleColumn

        Private OwnerRefs As Columns.ReferenceColumn
        Private ChildReferenceColumn As Columns.ReferenceColumn

        Private NameColumn2 As ColumnBase
        Private CodeColumn As ColumnBase
        Private GuidColumn As ColumnBase
        Private DescriptionColumn As ColumnBase
        Private UnitColumn As ColumnBase
        Private TypeColumn As ColumnBase
        Private StateColumn As ColumnBase
        Private ReferenceColumn As ColumnBase
        Private KindColumn As ColumnBase
        Private OrderColumn As ColumnBase
        Private PathColumn As ColumnBase
        Private LabelColumn As ColumnBase
        Private MeasureColumn2 As ColumnBase
        Private DoubleColumn As ColumnBase
        Private VersionColumn As ColumnBase
        Private CreatedColumn As ColumnBase
        Private ChangedColumn As ColumnBase
        Private OwnerColumn As ColumnBase
        Private SourceColumn As ColumnBase
        Private ScopeColumn As ColumnBase
        Private WeightColumn As ColumnBase
        Private HeightColumn As ColumnBase
        Private DepthColumn As ColumnBase

        Private GlobalIdentity As IdentityBase
        Private LocalIdentity As IdentityBase
        Private ParentIdentity As IdentityBase
        Private OwnerIdentity As IdentityBase
        Private ReferenceIdentity As IdentityBase

#Region "Options"

        ''' <summary>
        ''' Each flag and string in this region is set only by LoadModelOptions and keeps its
        ''' earlier value when that method receives Nothing.
        ''' </summary>
        Private IsCoreLoaded As Boolean
        Private HasGeometryFlag As Boolean
        Private HasModelInfoFlag As Boolean

        Private HasLicenseFlag As Boolean

        Private UseDefaultsFlag As Boolean
        Private HasPsetFlag As Boolean
        Private ModelAuthor As String

        Private ModelLicense As String

        Private IsExportEnabled As Boolean

        Private IsUserDefined As Boolean
        Private IsAutoNamed As Boolean

        Private SkipValidation As Boolean
        Private IsStrictMode As Boolean
        Private IsCompactOutput As Boolean
        Private IsRecursive As Boolean

        Private IsTableEmpty As Boolean

        Private IsPartial As Boolean
        Private HasWarnings As Boolean
        Private IsLocked As Boolean

#End Region

        Private _ownerHandle As Long

        Private RowIds As IList(Of Long)
        Private UnitScales As Dictionary(Of UnitDefinitionBase, Long)


        ''' <summary>
        ''' Translates option keys into fields, mostly by a plain presence test, so an option that
        ''' is present with any value counts as on. A Nothing argument leaves every field untouched.
        ''' The order of steps does not matter except that the layer-set check reads _model, which
        ''' must already be set. The method's only side effect besides the fields is one warning
        ''' report.
        ''' </summary>
        Private Sub LoadModelOptions(ByVal options As ModuleConfiguration)
            If options Is Nothing Then
                Exit Sub
            End If

            ' Example: a configuration holding only "R_PSet" gives IsCoreLoaded True and
            ' HasGeometryFlag, HasModelInfoFlag and HasLicenseFlag all False.
            If options.Contains("R_PSet") Then
                IsCoreLoaded = True
            Else
                IsCoreLoaded = False
            End If

            If options.Contains("R_PSet_ModelAuthorAndLicenseData") Then
                HasGeometryFlag = True
            Else
                HasGeometryFlag = False
            End If

            If options.Contains("R_PSet_ModelInfo") Then
                HasModelInfoFlag = True
            Else
                HasModelInfoFlag = False
            End If

            If options.Contains("R_PSet_SpatialLocationAndCharacteristics") Then
                HasLicenseFlag = True
            Else
                HasLicenseFlag = False
            End If

            ' The If(..., True, False) wrapper gives the same result as Contains alone: True
            ' exactly when the key is present.
            UseDefaultsFlag = If(options.Contains("ARC_ConvertArcToAsplineCurve"), True, False)

            ' Goes through IsOptionEnabled rather than Contains, so this flag follows that
            ' helper's test and not mere presence of the key.
            HasPsetFlag = If(IsOptionEnabled(options, "Elements_bone_In_MultiLayered_Spaces_IW"), True, False)

            Dim offsetValue As String = Nothing

            ' The option's value is wrapped in a fixed pattern, so an offset of "5" yields
            ' ModelAuthor "##4:! 5;". A missing key gives an empty string rather than Nothing, so
            ' callers can concatenate it without a null check.
            If options.TryGetValue("First_element_offset", offsetValue) Then
                ModelAuthor = String.Format("##4:! {0};", offsetValue)
            Else
                ModelAuthor = String.Empty
            End If

            ' Takes the option's Value only when the key exists, which avoids reading Item for a
            ' missing key. An absent option yields String.Empty.
            ModelLicense = If(options.Contains("SPATIAL_StructureName"), options.Item("SPATIAL_StructureName").Value, String.Empty)

            ' IsCompactOutput below reads the same key, so these two flags are always equal after
            ' this method runs.
            IsExportEnabled = If(options.Contains("BULD_Products_externales"), True, False)

            IsUserDefined = options.Contains("IFCSTRUCT_CATEGSTREETFURNITURE")

            IsAutoNamed = IsOptionEnabled(options, "SMB_Relationships_and_Properties_for_Spaces")

            ' Inverted test: SkipValidation is True when the key is absent and False when it is
            ' present.
            SkipValidation = If(options.Contains("GTEM_Remove_a_SQ_Ob_Geom"), False, True)

            If options.Contains("R_Units") Then
                IsStrictMode = True
            Else
                IsStrictMode = False
            End If

            IsCompactOutput = If(options.Contains("BULD_Products_externales"), True, False)


            IsRecursive = If(options.Contains("REP_SPACENAMES"), True, False)

            ' Only when this option is set is the "FacilitiesIn" table inspected. A non-empty
            ' table leaves IsTableEmpty False and reports that layer set information is lost,
            ' while an empty table sets it True. Without the option the flag is False, so True
            ' means both that the option is on and that the table has no rows.
            If options.Contains("Materials_are_assigned_as_IfcMaterialLayerSet") Then
                Dim facilitiesTable As Table = _model.Tables("FacilitiesIn")
                If facilitiesTable.Rows.Count > 0 Then
                    IsTableEmpty = False
                    Application.ReportWarning("Layer set information is lost")
                Else
                    IsTableEmpty = True
                End If
            Else
                IsTableEmpty = False
            End If

            IsPartial = options.Contains("Elements_bone_in_IW")
            IsPartial = False

            HasWarnings = IsOptionEnabled(options, "Materials_are_asssigned_as_IfcMaterialLayerSetUsage")
        End Sub

#Region "Option Getters"

        ''' <summary>
        ''' Read-only access for other parts of the exporter. Before LoadModelOptions has run with a
        ''' real configuration, these return False or Nothing.
        ''' </summary>
        Friend ReadOnly Property GetModelLicense As String
            Get
                Return ModelLicense
            End Get
        End Property

        Friend ReadOnly Property GetIsUserDefined As Boolean
            Get
                Return IsUserDefined
            End Get
        End Property

        Friend ReadOnly Property GetIsExportEnabled As Boolean
            Get
                Return IsExportEnabled
            End Get
        End Property

        Friend ReadOnly Property GetIsAutoNamed As Boolean
            Get
                Return IsAutoNamed
            End Get
        End Property

        Friend ReadOnly Property GetIsCompactOutput As Boolean
            Get
                Return IsCompactOutput
            End Get
        End Property

        Friend ReadOnly Property GetIsTableEmpty As Boolean
            Get
                Return IsTableEmpty
            End Get
        End Property

        Friend ReadOnly Property GetIsPartial As Boolean
            Get
                Return IsPartial
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Overwrites _ownerHandle with the value CreateOwnerHistoryInstances returns for the
        ''' current model handle. Calling it again replaces the stored handle rather than keeping
        ''' the old one.
        ''' </summary>
        Friend Sub RefreshElementCount()
            _ownerHandle = CreateOwnerHistoryInstances(_modelHandle)
        End Sub

        ''' <summary>
        ''' Exports a row only when IsIfcTableRow accepts its model row. With the filter active, a
        ''' row whose KeyValue is already in _instanceIds is skipped before that test. Both paths
        ''' use the same rowKey and rowView for ExportRowView, and nothing is exported for rows that
        ''' fail the checks.
        ''' </summary>
        Friend Sub ProcessRowEntry(rowKey As Long, ByVal rowView As RowView)
            If IsFilterActive() Then
                If _instanceIds.ContainsKey(rowView.KeyValue) Then
                    Exit Sub
                Else
                    'Try First Model Row directly!
                    If IsIfcTableRow(rowView.ModelRow) Then
                        ExportRowView(rowKey, rowView)
                        Exit Sub
                    End If
                End If

                ' Reached when the filter is active and the model row is not an IFC table row, so
                ' the unfiltered check below never runs for filtered calls.
                Exit Sub
            End If

            ' Without an active filter, _instanceIds is not consulted, so a row can be passed to
            ' ExportRowView again on a repeated call.
            If IsIfcTableRow(rowView.ModelRow) Then
                ExportRowView(rowKey, rowView)
            End If
        End Sub

    End Class
End Namespace
