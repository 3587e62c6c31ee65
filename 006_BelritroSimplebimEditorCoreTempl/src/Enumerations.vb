''' <summary>
''' Enumerations used across the template code: a template's storage format, the kinds of section a
''' template holds, item actions, requirement and report outcomes, IFC import actions, trim modes,
''' built-in template stages and move-and-rotate targets. Most reserve 0 for Unknown, so a field
''' never assigned reads as Unknown.
''' </summary>
Public Enum TemplateType
    Unknown = 0
    Excel = 1
    Xml = 2
    ArchiveExcel = 3
    ArchiveXml = 4
End Enum

''' <summary>
''' Section numbers are explicit and run without gaps from 1 to 56, so a new section takes 57.
''' Renumbering would change what any numeric comparison or cast sees.
''' </summary>
Public Enum TemplateSections
    Unknown = 0
    TemplateInfo = 1
    ModelAuthor = 2
    ModelLicense = 3
    IfcExportSettings = 4
    AddIdentitySourcesToCube = 5
    AddIdentitiesToCube = 6
    AddPropertySetIdentitiesToCube = 7
    AddElementQuantityIdentitiesToCube = 8
    AddMetadataToIdentitiesInCube = 9
    SetUnits = 10
    AddColumnsToTables = 11
    AddIdentitiesToTables = 12
    AddIdentitiesToColumns = 13
    SwapColumns = 14
    TrimStringCellValues_BeforeCopy = 15
    TrimStringCellValues_AfterCopy = 16
    FindAndReplaceStringCellValues_BeforeCopy = 17
    FindAndReplaceStringCellValues_AfterCopy = 18
    SetCellValuesBasedOnStringValues_BeforeCopy = 19
    SetCellValuesBasedOnStringValues_AfterCopy = 20
    CopyCellValues = 21
    MoveAndRotateSite = 22
    MoveAndRotateProject = 23
    IncludeExcludeRowViewsBasedOnTableView = 24
    IncludeExcludeRowViewsBasedOnStringValues = 25
    IncludeExcludeRowViewsBasedOnBooleanValues = 26
    IncludeExcludeColumnViews = 27
    SetAppearancesForRowViewsBasedOnTableView = 28
    SetAppearancesForRowViewsBasedOnStringValues = 29
    SetAppearancesForRowViewsBasedOnBooleanValues = 30
    RequireTableViews = 31
    RequireColumnViews = 32
    RulesForStringCellValues = 33
    Enrichment = 34
    BuiltInTemplates = 35
    DependsOnTemplates = 36
    IfcImportSettings = 37
    IfcImportConfiguration = 38
    SubstitutionLists = 39
    DefineGroupsBasedOnPropertyValues = 40
    ApplicationConfiguration = 41
    AssignGroupsToGroupCategories = 42
    AddClassificationSystems = 43
    RotateSite = 44
    AddGroupCategories = 45
End Enum

''' <summary>
''' The numbers here are one higher than in Xml.SetOrRemoveMetadataAction: AddOrReplace is 1 here
''' but 0 there. A numeric cast from that type would therefore turn AddOrReplace into Default, so
''' map by name.
''' </summary>
Public Enum TemplateItemAction
    Invalid = -1
    [Default] = 0
    AddOrReplace = 1
    AddIfMissing = 2
    Remove = 3
    Ignore = 4
End Enum

''' <summary>
''' NoRequirement is 0 here, but Xml.RequireObjectsRequireType gives MustHaveObjects 0 and
''' NoRequirement 2, so convert by name, not by cast.
''' </summary>
Public Enum RequireType
    NoRequirement = 0
    MustHaveObjects = 1
    MustNotHaveObjects = 2
End Enum

Public Enum ReportActionType
    Unknown = 0
    Fail = 1
    Warning = 2
    None = 3
End Enum

''' <summary>
''' ERROR is declared last but holds 0, so an unassigned IfcImportAction reads as ERROR, not Set.
''' </summary>
Public Enum IfcImportAction
    [Set] = 1
    Append = 2
    Remove = 3
    ' Read by IfcImportConfiguration.ActionResolved for a missing action.
    [ERROR] = 0
End Enum

Public Enum StringTrimType
    Unknown = 0
    Prefix = 1
    Postfix = 2
    Anywhere = 3
    RegularExpression = 4
    RegularExpressionInverse = 5
End Enum

Public Enum BuiltInTemplateSequence
    Unknown = 0
    BeforeTemplate = 1
    BeforeModelChanges = 2
    BeforeModelViewChanges = 3
    BeforeModelViewValidation = 4
    AfterTemplate = 5
End Enum

Public Enum BeforeOrAfter
    Before = 1
    After = 2
End Enum

Public Enum MoveAndRotateTarget
    Unknown = 0
    Project = 1
    Site = 2
End Enum
