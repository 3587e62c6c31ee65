Imports JalroNia.Core.Primitives
Imports JalroNia.Core.Math
Imports JalroNia.Core.DataCube.Primitives
Imports JalroNia.Core.DataCube.Universals
Imports JalroNia.Core.DataCube.FragmentNamespace
Imports JalroNia.Core.Application.KernelClasses

Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinTree

Imports JalroNia.Core.Libraries.DC

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        ''' <summary>
        ''' Like the other Boolean field below, starts as False until some code sets it.
        ''' </summary>
        Private TprLlANlP1 As Boolean
        ''' <summary>
        ''' Starts as Nothing, because this declaration creates no renderer instance.
        ''' </summary>
        Private xZ2LkVciNs As palette3DBase.Renderer

        Private zLpLyx4PLt As Boolean
        Private _setCamera2Value As String

        ''' <summary>
        ''' Starts as Nothing, so a Stopwatch must be created before it can be started or read.
        ''' </summary>
        Private ePgLU0akNV As Stopwatch




    End Class
End Namespace
