' The value-list table and column keys under the names ValuesRowWrapper reads them by: they are the
' keys Identities registers (Identities.KeyConstants.vb).
Friend Class PredefinedTableKeys
    ''' <summary>
    ''' A Const must be initialised from a constant, so Identities.KEY_TABLE_VALUELISTS is itself a
    ''' Const and its text is copied in at compile time.
    ''' </summary>
    Public Const SI_VALUES As String = Identities.KEY_TABLE_VALUELISTS
End Class

Friend Class PredefinedColumnKeys
    ''' <summary>
    ''' Each column key below only renames an Identities key, so a comparison against either name
    ''' tests the same text.
    ''' </summary>
    Public Const HU_MODEL_VIEW_COLUMN As String = Identities.KEY_COL_MODELVIEW
    Public Const HU_GROUP_GUID_COLUMN As String = Identities.KEY_COL_GROUPGUID
    Public Const HU_GROUP_CATEGORY_KEY_COLUMN As String = Identities.KEY_COL_GROUPCATEGORYCLASSIFICATION
    ''' <summary>
    ''' Identities is the one place these key texts are set; a changed key there reaches here only
    ''' after a rebuild.
    ''' </summary>
    Public Const SI_REFERENCED_TABLE_KEY_COLUMN As String = Identities.KEY_COL_TABLEIDENTITY
    Public Const SI_REFERENCED_COLUMN_KEY_COLUMN As String = Identities.KEY_COL_COLUMNIDENTITY
    Public Const SI_VALUES_TYPE_COLUMN As String = Identities.KEY_COL_VALUESTYPE
    Public Const SI_VALIDATION_TARGET_COLUMN As String = Identities.KEY_COL_VALIDATIONTARGET
    Public Const SI_VALUES_AS_STRING_LIST_COLUMN As String = Identities.KEY_COL_TEXTVALUES
    Public Const SI_STRING_OPERATOR_COLUMN As String = Identities.KEY_COL_TEXTOPERATOR
    Public Const SI_CASE_SENSITIVE_COLUMN As String = Identities.KEY_COL_TEXTCASESENSITIVE
    Public Const SI_ALLOW_EMPTY_VALUES_COLUMN As String = Identities.KEY_COL_EMPTYVALUESOK
    ''' <summary>
    ''' A new column key belongs in Identities first and is then aliased here.
    ''' </summary>
    Public Const SI_REQUIRE_UNIQUE_COLUMN As String = Identities.KEY_COL_REQUIREUNIQUE
End Class
