' Serves as the abstract base for row filter rules, building on TemplateRules.RuleItemBase and
' exposing a target, a column name and a logical type as read-only properties. Each subclass must
' supply WriteMetadata to record itself into a MetadataCollection at a given index, and
' IsTargetAll is derived from Target.
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Global.RowFilterRules
    Friend MustInherit Class RowFilterRuleBase
        Inherits TemplateRules.RuleItemBase

        Private _target As String
        Private _columnName As String
        Private _logicalType As LogicalType

        Friend MustOverride Sub WriteMetadata(ByVal metadata As MetadataCollection, ByVal index As Integer)

        Friend ReadOnly Property Target As String
            Get
                Return _target
            End Get
        End Property

        ''' <summary>
        ''' The comparison ignores case, so "all" or "All" yields True; ToUpper is called on Target,
        ''' so a Target of Nothing raises NullReferenceException.
        ''' </summary>
        Friend ReadOnly Property IsTargetAll As Boolean
            Get
                Return Target.ToUpper = "ALL"
            End Get
        End Property

        Friend ReadOnly Property ColumnName As String
            Get
                Return _columnName
            End Get
        End Property

        Friend ReadOnly Property LogicalType As LogicalType
            Get
                Return _logicalType
            End Get
        End Property

    End Class
End Namespace
