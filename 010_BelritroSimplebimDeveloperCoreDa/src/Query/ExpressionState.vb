' Stages an expression moves through; each failure code is minus the stage it fails to reach, for
' example -3 for InfoParsed.
Namespace Query
Public Enum ExpressionState

    ValidatingSyntaxFailed = -2
    ParsingInfoFailed = -3
    ResolvingDefinitionsFailed = -4
    ResolvingVariablesFailed = -5

    Empty = 0
    Initialized = 1
    SyntaxValidated = 2
    InfoParsed = 3
    DefinitionsResolved = 4
    VariablesResolved = 5

End Enum

End Namespace
