' Missing from the first commit: the strongly typed class over My/Resources.resx, with the image
' the layers show.
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property IFC_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IFC_16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
