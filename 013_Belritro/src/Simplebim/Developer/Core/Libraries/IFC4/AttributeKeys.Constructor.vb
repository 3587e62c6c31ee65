Option Explicit On
Option Strict On
Option Compare Binary

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class AttributeKeys

#Region "Constructors"

    ''' <summary>
    ''' This class can't and/or shouldn't be initialized.
    ''' </summary>
    Private Sub New()
        'do nothing
    End Sub

#End Region

End Class
End Namespace
