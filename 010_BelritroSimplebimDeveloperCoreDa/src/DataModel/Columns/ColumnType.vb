Namespace DataModel.Columns
''' <summary>
''' Values 1 and 10 are unassigned, so not every integer in range is a member.
''' </summary>
Public Enum ColumnType
    Unknown = 0
    [Boolean] = 2
    [Double] = 3
    [Integer] = 4
    Logical = 5
    [String] = 6
    Reference = 7
    ReferencedBy = 8
    MeasureValue = 9
    Mixed = 11
    Binary = 12
    [Date] = 13
    DateTime = 14
    TimeOfDay = 15
    ' Names other parts give the members above
    Measure = MeasureValue
    Text = [String]
    Label = [String]
    StringValue = [String]
    StringColumn = [String]
    TypeString = [String]
    IdentifiedValue = [String]
    Service = [String]
    Number = [Double]
    Real = [Double]
    [Decimal] = [Double]
    Numeric = [Double]
    DoubleValue = [Double]
    TypeDouble = [Double]
    [Long] = [Integer]
    Int = [Integer]
    IntegerValue = [Integer]
    TypeInteger = [Integer]
    BooleanValue = [Boolean]
    Bool = [Boolean]
    TypeDate = [Date]
    Entity = Reference
    None = Unknown
    Undefined = Unknown
    StringType = [String]
    TextColumn = [String]
    NumericValue = [Double]
    DoubleColumn = [Double]
    IntColumn = [Integer]
    TypeBoolean = [Boolean]
    BooleanColumn = [Boolean]
    BoolColumn = [Boolean]
    TypeLogical = Logical
    LogicalValue = Logical
    Quantity = MeasureValue
    Time = TimeOfDay
    DateTimeColumn = DateTime
    ReferencedByColumn = ReferencedBy
    StringField = [String]
    ReferringGroupKeyValue = Reference
    ' 012 adds a jump column as 'DOTTED Or JUMP' and fills it with reference lists: both are Reference
    DOTTED = Reference
    JUMP = Reference
End Enum
End Namespace
