Namespace ScanRules
    ''' <summary>
    ''' How a ScanRule mask is read (ScanRule.FillProperty): not at all, by file, or one flag per
    ''' character.
    ''' </summary>
    Friend Enum ScanMode
        None
        File
        Image
    End Enum
End Namespace
