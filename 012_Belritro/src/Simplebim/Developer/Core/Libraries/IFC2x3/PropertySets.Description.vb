Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class PropertySets

        ''' <summary>
        ''' The description Identities gives a flat property identity: the property set and
        ''' property names, in the form ElementQuantities.GetQuantityDescription falls back to.
        ''' </summary>
        Public Shared Function GetPropertyDescription(ByVal propertySetName As String, ByVal propertyName As String) As String
            Return String.Format("{0}.{1}", propertySetName, propertyName)
        End Function

    End Class

End Namespace
