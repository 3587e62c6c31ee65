' Builds text keys for classification group categories at instance, type and predefined-type
' level; each key starts with a level tag, then joins upper-cased names with commas.
Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Classifications

#Region "Static methods"

#Region "Keys"


        Public Shared Function GetGroupCategoryInstanceKey(ByVal instanceName As String) As String
            ' Upper-casing makes "wall" and "Wall" give the same key; a Nothing name throws.
            Return String.Format("CATEGORYINSTANCE;{0}", instanceName.ToUpper())
        End Function

        Public Shared Function GetGroupCategoryTypeKey(ByVal instanceName As String, ByVal typeName As String) As String
            Return String.Format("CATEGORYTYPE;{0},{1}", instanceName.ToUpper(), typeName.ToUpper())
        End Function

        Public Shared Function GetGroupCategoryPredefinedKey(ByVal instanceName As String, ByVal typeName As String, ByVal predefinedType As String) As String
            Return String.Format("PREDEFINEDTYPE;{0},{1},{2}", instanceName.ToUpper(), typeName.ToUpper(), predefinedType.ToUpper())
        End Function

        ''' <summary>
        ''' The parent key is inserted with its case unchanged, e.g. "CATEGORYINSTANCE;WALL" with
        ''' "solid" gives "PREDEFINEDSUBTYPE;CATEGORYINSTANCE;WALL,SOLID".
        ''' </summary>
        Public Shared Function GetGroupCategoryPredefinedKey(ByVal parentKey As String, ByVal predefinedType As String) As String
            Return String.Format("PREDEFINEDSUBTYPE;{0},{1}", parentKey, predefinedType.ToUpper())
        End Function

#End Region

#End Region

    End Class
End Namespace
