Namespace Query
Public Enum ExpressionReturnValueType

    ''' <summary>
    ''' NotDefined is zero, the default for any unset return type.
    ''' </summary>
    NotDefined = 0

    ''' <summary>
    ''' to treat all other as subset
    ''' NotDefined is also subnotation of it
    ''' </summary>
    ''' <remarks>treated as Belritro LogicalType</remarks>
    [Boolean] = 1

    Number = 2

    DateTime = 3

    [String] = 4

End Enum
End Namespace
