Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Localization

Namespace Query

''' <summary>
''' The concatenation type of <see cref="ValueQueryItem" /> and <see cref="HierarchyQueryItem" />
''' </summary>
Public Enum ConcatenationType
    <Description("Equals any of")>
    <ResourceLocalizableDescription("ConcatenationType_EqualsAnyOf", GetType(Strings))>
    EqualsAnyOf = 0

    <Description("Excludes all of")>
    <ResourceLocalizableDescription("ConcatenationType_ExcludesAllOf", GetType(Strings))>
    ExcludesAllOf = 1
End Enum

''' <summary>
''' The explicit operator used for comparing <see cref="ValueQueryItem" /> and <see cref="IncrementalQueryItem" /> values
''' </summary>
Public Enum NumericOperator
    ''' <summary>
    ''' Numbering starts at 1, so an unassigned NumericOperator holds 0, which names no member.
    ''' </summary>
    Equals = 1
    NotEquals = 2
    LessThan = 3
    LessThanOrEquals = 4
    GreaterThanOrEquals = 5
    GreaterThan = 6
End Enum

''' <summary>
''' The explicit operator used for comparing <see cref="StringValueQueryItem" /> values
''' </summary>
Public Enum StringOperator
    ''' <summary>
    ''' Members pair up: each even value is case-sensitive and the next odd value is its
    ''' case-insensitive form. So value \ 2 gives the comparison (Equals, NotEquals, LessThan,
    ''' LessThanOrEquals, GreaterThanOrEquals, GreaterThan), e.g. 5 \ 2 = 2 is LessThan and 5 Mod 2
    ''' = 1 means case-insensitive.
    ''' </summary>
    EqualsCaseSensitive = 0
    EqualsCaseInsentitive = 1
    NotEqualsCaseSensitive = 2
    NotEqualsCaseInsensitive = 3
    LessThnCaseSensitive = 4
    LessThanCaseInsensitive = 5
    LessThanOrEqualsCaseSensitive = 6
    LessThanOrEqualsCaseInsensitive = 7
    GreaterThanOrEqualsCaseSensitive = 8
    GreaterThanOrEqualsCaseInsensitive = 9
    GreaterThanCaseSensitive = 10
    GreaterThanCaseInsensitive = 11
End Enum

''' <summary>
''' The explicit operator used for comparing <see cref="BooleanValueQueryItem" /> values
''' </summary>
Public Enum BooleanOperator
    Equals = 0
    NotEquals = 1
End Enum

''' <summary>
''' The explicit operator used for comparing <see cref="DateTimeValueQueryItem" /> values
''' </summary>
Public Enum DateTimeOperator
    ''' <summary>
    ''' Values are implicit from IsBetween = 0, so reordering members changes their numbers, and an
    ''' unassigned value reads as IsBetween.
    ''' </summary>
    <Description("Between")>
    <ResourceLocalizableDescription("DateTimeOperator_Between", GetType(Strings))>
    IsBetween

    <Description("Equals")>
    <ResourceLocalizableDescription("DateTimeOperator_Equals", GetType(Strings))>
    Equals

    <Description("Is before")>
    <ResourceLocalizableDescription("DateTimeOperator_IsBefore", GetType(Strings))>
    IsBefore

    <Description("Is before or at")>
    <ResourceLocalizableDescription("DateTimeOperator_IsBeforeOrAt", GetType(Strings))>
    IsBeforeOrAt

    <Description("Is after")>
    <ResourceLocalizableDescription("DateTimeOperator_IsAfter", GetType(Strings))>
    IsAfter

    <Description("Is at or after")>
    <ResourceLocalizableDescription("DateTimeOperator_IsAtOrAfter", GetType(Strings))>
    IsAtOrAfter
End Enum

''' <summary>
''' The explicit operator used for comparing <see cref="TimeOfDayValueQueryItem" /> values
''' </summary>
Public Enum TimeOfDayOperator
    ''' <summary>
    ''' Resource keys are shared with DateTimeOperator, so editing those strings changes both enums.
    ''' Equals is 0 here but 1 there, so casting between the two enums shifts every member by one.
    ''' </summary>
    <Description("Equals")>
    <ResourceLocalizableDescription("DateTimeOperator_Equals", GetType(Strings))>
    Equals

    <Description("Is before")>
    <ResourceLocalizableDescription("DateTimeOperator_IsBefore", GetType(Strings))>
    IsBefore

    <Description("Is before or at")>
    <ResourceLocalizableDescription("DateTimeOperator_IsBeforeOrAt", GetType(Strings))>
    IsBeforeOrAt

    <Description("Is after")>
    <ResourceLocalizableDescription("DateTimeOperator_IsAfter", GetType(Strings))>
    IsAfter

    <Description("Is at or after")>
    <ResourceLocalizableDescription("DateTimeOperator_IsAtOrAfter", GetType(Strings))>
    IsAtOrAfter
End Enum
End Namespace
