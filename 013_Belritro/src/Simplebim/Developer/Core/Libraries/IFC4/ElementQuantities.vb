' Builds a quantity's description by filling a translated text template with its quantity set,
' quantity and entity names, through a class that only offers shared members.
Imports DC = JalroNia.Core.Libraries.DC
Imports IFC2x3 = JalroNia.Core.Libraries.IFC2x3
Imports JalroNia.Core.Application

Namespace Simplebim.Developer.Core.Libraries.IFC4
Public Class ElementQuantities

    Private Sub New()
        ' prevent class instance creation
    End Sub

    Public Shared Function GetQuantityDescription(ByVal entityName As String, ByVal quantitySetName As String, ByVal quantityName As String) As String
        'Headline
        Dim description As String = String.Format(Application.Translate(1017016), quantitySetName, quantityName, entityName)
        Return description
    End Function

End Class
End Namespace
