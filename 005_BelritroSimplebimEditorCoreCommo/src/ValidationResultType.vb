Imports System.ComponentModel
''' <summary>
''' Defines the possible Validation result types.
''' </summary>
Public Enum ValidationResultType
    ''' <summary>
    ''' Negative numbers mark an unknown, failing or warning outcome, and positive numbers mark a
    ''' passing or neutral one; zero is kept for NotValidated. Because of this, a check such as
    ''' value &lt; 0 puts Unknown in the same group as the failures. The numbers are not in member
    ''' order. Positive and negative members alternate through the list, so order of declaration
    ''' says nothing about severity. A new failing outcome should take the next free negative
    ''' number, -18, and a new passing outcome the next free positive number, 13. Visual Basic
    ''' accepts two members with the same number, and two such names would compare equal.
    ''' </summary>
    [Unknown] = -1
    ''' <summary>
    ''' Validation has not been performed yet, thus the result type cannot be determined.
    ''' </summary>
    [NotValidated] = 0
    ''' <summary>
    ''' Property has only valid values.
    ''' </summary>
    PropertyHasOnlyValidValues = 1
    ''' <summary>
    ''' Property has empty values.
    ''' </summary>
    PropertyHasEmptyValues = -2
    ''' <summary>
    ''' Property has invalid values.
    ''' </summary>
    PropertyHasInvalidValues = -3
    ''' <summary>
    ''' Required property has values.
    ''' </summary>
    RequiredPropertyHasValues = 2
    ''' <summary>
    ''' Required property has empty values.
    ''' </summary>
    RequiredPropertyHasEmptyValues = -4
    ''' <summary>
    ''' Required object group doesn't contain any objects.
    ''' </summary>
    RequiredObjectGroupHasNoObjects = -5
    ''' <summary>
    ''' Property is excluded from output.
    ''' </summary>
    RequiredPropertyIsExcluded = -6
    ''' <summary>
    ''' Required object class contains no objects.
    ''' </summary>
    RequiredObjectClassHasNoObjects = -7
    ''' <summary>
    ''' Required object class has no included objects.
    ''' </summary>
    RequiredObjectClassHasNoIncludedObjects = -8
    ''' <summary>
    ''' There are properties that failed validation.
    ''' </summary>
    PropertiesFailed = -9
    ''' <summary>
    ''' There are properties which has warnings.
    ''' </summary>
    PropertiesHaveWarnings = -10
    ''' <summary>
    ''' Not required property is included in output.
    ''' </summary>
    NotRequiredPropertyIncluded = -11
    ''' <summary>
    ''' All validated properties passed.
    ''' </summary>
    AllValidatedPropertiesPassed = 3
    ''' <summary>
    ''' Value is not validated.
    ''' </summary>
    ValueIsNotValidated = 4
    ''' <summary>
    ''' Is not an empty value.
    ''' </summary>
    EmptyValuesAreAllowed = 5
    ''' <summary>
    ''' Empty value.
    ''' </summary>
    EmptyValuesAreNotAllowed = -12
    ''' <summary>
    ''' Valid property value.
    ''' </summary>
    ValidPropertyValue = 6
    ''' <summary>
    ''' Invalid property value.
    ''' </summary>
    InvalidPropertyValue = -13
    ''' <summary>
    ''' Required object class contains objects.
    ''' </summary>
    RequiredObjectClassHasObjects = 7
    ''' <summary>
    ''' Required object group contains objects.
    ''' </summary>
    RequiredObjectGroupHasObjects = 8
    ''' <summary>
    ''' Must be empty object class contains no objects.
    ''' </summary>
    MustBeEmptyObjectClassIsEmpty = 9
    ''' <summary>
    ''' Must be empty object group contains no objects.
    ''' </summary>
    MustBeEmptyObjectGroupIsEmpty = 10
    ''' <summary>
    ''' Must be empty object class has objects.
    ''' </summary>
    MustBeEmptyObjectClassHasObjects = -14
    ''' <summary>
    ''' Must be empty object group has objects.
    ''' </summary>
    MustBeEmptyObjectGroupHasObjects = -15
    ''' <summary>
    ''' Required group property doesn not have any empty values.
    ''' </summary>
    RequiredGroupPropertyHasValue = 11
    ''' <summary>
    ''' Required group property has empty values.
    ''' </summary>
    RequiredGroupPropertyHasEmptyValue = -16
    ''' <summary>
    ''' Group property has valid value.
    ''' </summary>
    GroupPropertyHasValidValue = 12
    ''' <summary>
    ''' Group property has invalid value.
    ''' </summary>
    GroupPropertyHasInvalidValue = -17
End Enum
