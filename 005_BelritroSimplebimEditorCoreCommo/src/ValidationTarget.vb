''' <summary>
''' Defines the possible targets of validation.
''' </summary>
Public Enum ValidationTarget

    ''' <summary>
    ''' Targets data cube table and default table, everything that is not specified in object groups. Most data cube tables belong to this group.
    ''' </summary>
    TableOrDefault = 1

    ''' <summary>
    ''' Target is Object group.
    ''' </summary>
    [Group] = 2
End Enum
