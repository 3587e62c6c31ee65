Namespace Belritro.simplebim.Developer.Core
''' <summary>
''' The plug-in's own place, where My.Application.Info stands in a program: Info describes this
''' plug-in's assembly, so Info.DirectoryPath is the folder the module loader found it in (the
''' importers' working files and the additional data file are kept there).
''' </summary>
Friend NotInheritable Class ModuleHost

    Friend Shared ReadOnly Property Current As New ModuleHost()

    ''' <summary>The module's state; its additional data lives in the module's folder.</summary>
    Friend Shared ReadOnly Property ModuleState As ModuleHost = Current

    Friend ReadOnly Property AdditionalData As ModuleHost
        Get
            Return Me
        End Get
    End Property

    Friend ReadOnly Property Info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(ModuleHost).Assembly)

End Class
End Namespace
