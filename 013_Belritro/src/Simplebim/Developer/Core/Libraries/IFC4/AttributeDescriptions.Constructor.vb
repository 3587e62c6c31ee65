' Makes the parameterless AttributeDescriptions constructor private, so code outside the class
' cannot call it.
Imports System.Runtime.CompilerServices

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class AttributeDescriptions

    ''' <summary>
    ''' NoInlining stops the JIT from inlining this constructor.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub New()
    End Sub

End Class
End Namespace
