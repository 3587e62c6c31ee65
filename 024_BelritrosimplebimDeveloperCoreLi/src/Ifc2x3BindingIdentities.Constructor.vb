' The private constructor empties the mapping collection and then fills it through two
' registration calls.
Partial Public Class Ifc2x3BindingIdentities

#Region "Constructor"
    Private Sub New()
        ' Clearing first leaves only the entries added below.
        root_idm_mappings.Clear()

        add_belongs_to_system()
        add_equals_mapping()

    End Sub
#End Region

End Class
