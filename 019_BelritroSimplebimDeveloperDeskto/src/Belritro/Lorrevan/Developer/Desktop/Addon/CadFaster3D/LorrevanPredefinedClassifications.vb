' Names of predefined classification columns the bridge reads, defined nowhere in the first commit;
' the name is made from the constant's own name.
Namespace Global.Belritro.Lorrevan.Developer.Desktop.Addon.CadFaster3D

    Friend NotInheritable Class LorrevanPredefinedClassifications

        ''' <summary>The column of a view-content row that refers to the rows of the referenced view.</summary>
        Public Const VIEW_CONTENT_REF_VIEW_RELATION_COL_NAME As String = "ViewContentRefViewRelation"

    End Class

End Namespace
