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

    ' Names the template engine (006) gives the targets: a plain table name (value), a [bracketed] group name (column)
    ' and the properties of a group.
    Value = TableOrDefault
    Column = [Group]
    Properties = [Group]
End Enum
