''' <summary>
''' Orders protection levels with explicit values 0 to 2; an Enum with no access modifier defaults
''' to Friend.
''' </summary>
Enum PasswordLevel
    None = 0
    Password = 1
    Formula = 2
End Enum
