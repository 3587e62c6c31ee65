' Enumerations for single template items: enrichment column roles, metadata targets and
' set-cell-value targets.
Namespace TemplateItem
Public Enum EnrichmentColumnType
    Unknown = 0
    Match = 1
    Info = 2
    [Set] = 3
End Enum

''' <summary>
''' Each target is one above its Xml.SetOrRemoveMetadataTarget counterpart, for example Identity is
''' 1 here and 0 there.
''' </summary>
Public Enum MetadataTarget
    Invalid = -1
    Unset = 0
    Identity = 1
    Classification = 2
    Group = 3
    Cube = 4
    Model = 5
    ModelView = 6
End Enum

Public Enum SetCellValueTarget
    Resolve = 0
    TableRows = 1
    GroupRows = 2
    GroupCategory = 3
    Group = 4
End Enum


End Namespace
