' Inside the namespaces Belritro.Simplebim.Developer.Desktop.*, "My" binds to part 020's namespace
' Belritro.Simplebim.Developer.Desktop.My (020's root namespace), not to this project's Global.My.
' This module hands this project's My.Application and My.Computer on under that name; the
' resources sit there too (Resources.Designer.vb). Global.My.Resources keeps the two images that
' files outside those namespaces name.
Namespace Global.Belritro.Simplebim.Developer.Desktop.My

    <HideModuleName()>
    Friend Module FrameMy

        Friend ReadOnly Property Application() As Global.My.MyApplication
            Get
                Return Global.My.MyProject.Application
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return Global.My.MyProject.Computer
            End Get
        End Property

    End Module

End Namespace

Namespace Global.My.Resources

    <HideModuleName()>
    Friend Module Resources

        Friend ReadOnly Property Transparent_form() As System.Drawing.Bitmap
            Get
                Return Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Transparent_form
            End Get
        End Property

        Friend ReadOnly Property SimplebimBackgoundBlack() As System.Drawing.Bitmap
            Get
                Return Global.Belritro.Simplebim.Developer.Desktop.My.Resources.SimplebimBackgoundBlack
            End Get
        End Property

    End Module

End Namespace
