' Part of AttributeKeys that only defines its parameterless constructor.
Namespace Simplebim.Developer.Core.Libraries.IFC2x3
    Partial Public Class AttributeKeys
        Inherits Object

        ''' <summary>
        ''' Being private, only code inside AttributeKeys can create instances.
        ''' </summary>
        Private Sub New()
        End Sub
    End Class
End Namespace
