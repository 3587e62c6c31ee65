''' <summary>
''' Keys of the IFC export options (the values of Settings.IncludedIfcExportOptions), of the items
''' that Settings.ConfigureDedravaRexequence writes into a decubifier's configuration, and the
''' constants that a startup script may use in its lines. Written from those callers; the texts are
''' plain wording made from the names.
''' </summary>
Public NotInheritable Class Keys

    Private Sub New()
    End Sub

    Public Const ExportIfcDoNotQuantify As String = "ExportIfcDoNotQuantify"
    Public Const ExportIfcDoNotMergeReplicates As String = "ExportIfcDoNotMergeReplicates"
    Public Const ExportIfcDoNotAssignBuildings As String = "ExportIfcDoNotAssignBuildings"
    Public Const ExportIfcDoNotIncludeAttributes As String = "ExportIfcDoNotIncludeAttributes"
    Public Const ExportIfcDoNotAddAssociates As String = "ExportIfcDoNotAddAssociates"
    Public Const ExportIfcDoNotIncludeReferences As String = "ExportIfcDoNotIncludeReferences"
    Public Const ExportIfcDoNotIncludeSurfaceData As String = "ExportIfcDoNotIncludeSurfaceData"
    Public Const ExportIfcDoNotIncludeRepresentations As String = "ExportIfcDoNotIncludeRepresentations"
    Public Const ExportIfcDoNotGroupPointsAndColors As String = "ExportIfcDoNotGroupPointsAndColors"
    Public Const ExportIfcDoNotIncludeStyles As String = "ExportIfcDoNotIncludeStyles"
    Public Const ExportIfcExcludeLayerAssignments As String = "ExportIfcExcludeLayerAssignments"
    Public Const ExportIfcExcludeStyledItemProperties As String = "ExportIfcExcludeStyledItemProperties"
    Public Const ExportIfcExcludeAggregations As String = "ExportIfcExcludeAggregations"
    Public Const ExportIfcExcludeRepresentations As String = "ExportIfcExcludeRepresentations"
    Public Const ExportIfcExcludeSurfaces As String = "ExportIfcExcludeSurfaces"

    Public Const ModuleConfigurationNameFileInstruction As String = "FileInstruction"
    Public Const ModuleConfigurationNameFileInstructionValueExportIfc2x3 As String = "ExportIfc2x3"
    Public Const ModuleConfigurationNameFileSchema As String = "FileSchema"
    Public Const ModuleConfigurationNameFileApplicationName As String = "FileApplicationName"
    Public Const ModuleConfigurationNameFileName As String = "FileName"
    Public Const ModuleConfigurationNameObjFullGeometry As String = "ObjFullGeometry"
    Public Const ModuleConfigurationNameQuantifyReplicates As String = "QuantifyReplicates"
    Public Const ModuleConfigurationNameMergeReplicates As String = "MergeReplicates"
    Public Const ModuleConfigurationNameCleanMetaFile As String = "CleanMetaFile"
    Public Const ModuleConfigurationNameObjScanAttributes As String = "ObjScanAttributes"
    Public Const ModuleConfigurationNameObjAddAssociates As String = "ObjAddAssociates"
    Public Const ModuleConfigurationNameObjIncludeReferences As String = "ObjIncludeReferences"
    Public Const ModuleConfigurationNameObjScanSurface As String = "ObjScanSurface"
    Public Const ModuleConfigurationNameObjScanRepresentation As String = "ObjScanRepresentation"
    Public Const ModuleConfigurationNameObjGroupPointsAndColor As String = "ObjGroupPointsAndColor"
    Public Const ModuleConfigurationNameObjIncludeStyle As String = "ObjIncludeStyle"
    Public Const ModuleConfigurationNameExportResourceLayerName As String = "ExportResourceLayerName"
    Public Const ModuleConfigurationNameExportResourceStyledItem As String = "ExportResourceStyledItem"
    Public Const ModuleConfigurationNameExportExcludeAggregation As String = "ExportExcludeAggregation"
    Public Const ModuleConfigurationNameExportExcludeShapeRepresentation As String = "ExportExcludeShapeRepresentation"
    Public Const ModuleConfigurationNameExcludeSurface As String = "ExcludeSurface"

    ''' <summary>
    ''' The variables a startup script line may hold: the script's folder, and the model file with
    ''' its folder, name and extension. Written in braces, like the script's own variables.
    ''' </summary>
    Public NotInheritable Class Constants

        Private Sub New()
        End Sub

        Public Const PATH As String = "{PATH}"
        Public Const FILE As String = "{FILE}"
        Public Const DIR As String = "{DIR}"
        Public Const NAME As String = "{NAME}"
        Public Const EXT As String = "{EXT}"

    End Class

End Class
