' My.Resources of part 025: the images Cubifier (iailogo_32) and ObjectClassImportForm (warning_32) read.
' No .resx came with the part: each image is a small blank placeholder.
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property iailogo_32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("iailogo_32"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning_32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warning_32"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
