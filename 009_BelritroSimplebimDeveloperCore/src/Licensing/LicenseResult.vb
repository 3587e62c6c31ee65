Namespace Licensing

''' <summary>
''' OK is the only positive value and every failure is a distinct negative code, so a value above
''' zero means success. No member is 0, so an unassigned LicenseResult matches no named result. New
''' failures need fresh negative numbers so existing codes keep their meaning.
''' </summary>
Public Enum LicenseResult
    ''' <summary>
    ''' The license as OK
    ''' </summary>
    ''' <remarks></remarks>
    OK = 1

    ''' <summary>
    ''' The license could not be parsed.
    ''' </summary>
    ''' <remarks></remarks>
    CannotParseFormat = -1

    ''' <summary>
    ''' The content of the license could not be parsed, or a license property had invalid value.
    ''' </summary>
    ''' <remarks></remarks>
    CannotParseContent = -2

    ''' <summary>
    ''' The license is not for the proper developer.
    ''' </summary>
    ''' <remarks></remarks>
    DeveloperIdDoesNotMatch = -3

    ''' <summary>
    ''' The license is not for the current execution assembly.
    ''' </summary>
    ''' <remarks></remarks>
    ExeNameDoesNotMatch = -4

    ''' <summary>
    ''' The license is not for the current version of the host application.
    ''' </summary>
    ''' <remarks></remarks>
    PlatformVersionDoesNotMatch = -5

    ''' <summary>
    ''' Developer ID of login is already expired.
    ''' </summary>
    ''' <remarks></remarks>
    DeveloperIdExpired = -6

    ''' <summary>
    ''' License with same key already exists.
    ''' </summary>
    ''' <remarks></remarks>
    LicenseWithSameKeyAlreadyExists = -7

    ''' <summary>
    ''' The evaluation period has expired.
    ''' </summary>
    ''' <remarks></remarks>
    EvaluationPeriodHasExpired = -8

    ''' <summary>
    ''' Hash value of license did not match.
    ''' </summary>
    ''' <remarks></remarks>
    LicenseHasBeenTamperedWith = -9

    ''' <summary>
    ''' Logging failed and evaluation period has expired.
    ''' </summary>
    ''' <remarks></remarks>
    LoggingFailedAndEvaluationPeriodHasExpired = -10

    ''' <summary>
    ''' The license has expired, the EndDate is in the past.
    ''' </summary>
    ''' <remarks></remarks>
    LicenseHasExpired = -11

    ' Names part 021 uses for OK and LicenseHasExpired.
    Valid = OK
    ExpiredApplication = LicenseHasExpired
End Enum
End Namespace
