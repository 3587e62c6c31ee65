Namespace TableWrapper
    ''' <summary>
    ''' Specifies columns that are not created in TableWrapper but they can be processed by expressions. 
    ''' </summary>
    Public Enum ColumnWrapperSpecialColumn

        ''' <summary>
        ''' Column is not special, no special processing is needed.
        ''' </summary>
        None = 0

        ''' <summary>
        ''' Column contains group names (it is like hidden (scan) columns that contain group name for each row in GroupWrapper.
        ''' </summary>
        GroupName = -1

        ''' <summary>
        ''' Column contains the name of the Object Class which defines the group. 
        ''' </summary>
        GroupCategory = -2

        ''' <summary>
        ''' Column contains Row Count in the group.
        ''' </summary>
        GroupRowCount = -3
    End Enum
End Namespace
