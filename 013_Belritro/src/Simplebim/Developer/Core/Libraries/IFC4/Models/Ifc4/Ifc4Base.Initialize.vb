Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Partial Public MustInherit Class Ifc4Base

        ' The initialization hooks the generated wrapper constructors call "if existing", written
        ' from those constructors: InitializeWrapper is the wrapper's own step, BaseInitializeWrapper
        ' and BaseInitialize its base class's. No wrapper has an initialization step of its own, so
        ' each does nothing until a wrapper overrides it.

        Protected Overridable Sub InitializeWrapper()
        End Sub

        Protected Overridable Sub BaseInitializeWrapper()
        End Sub

        Protected Overridable Sub BaseInitialize()
        End Sub

    End Class

End Namespace
