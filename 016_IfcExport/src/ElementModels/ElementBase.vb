' Base for exported elements, holding an element kind and the data row it came from. The
' parameterless constructor leaves both fields unset for derived types that assign fields
' themselves.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports ElementKinds

Namespace ElementModels
    Friend MustInherit Class ElementBase
        Friend Kind As ElementKind
        Friend Row As Row

        ''' <summary>For MaterialKey, ValueSet and ValueAssignment, which declare no constructor.</summary>
        Protected Sub New()
        End Sub

        Friend Sub New(ByVal newKind As ElementKind, ByVal newRow As Row)
            Kind = newKind
            Row = newRow
        End Sub

    End Class
End Namespace
