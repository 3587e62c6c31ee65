Namespace Players
''' <summary>
''' Specifies the type of changes when the selection changes 
''' </summary>
Public Enum SelectionChangeType
    ''' <summary>
    ''' Implicit values 0 to 6 follow declaration order. None (0) is the default of an unassigned
    ''' value.
    ''' </summary>
    None          'no changes in selection 
    Add          'only add items
    Remove        'only remove items
    Clear         'only clear the selection
    AddRemove     'mixture of add and remove
    Reset         'select everything for cleanup
    Empty         'provides empty selection, fits back with design 
End Enum
End Namespace
