' Missing from the first commit: the strongly typed class over My/Resources/Errors.resx, with the one
' string ModuleInfoCollection.Add reads.
Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class for the error messages.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Errors

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.Simplebim.Developer.Core.Runtime.Errors", GetType(Errors).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Format: {0} Guid, {1} name of the module not added, {2} name of the module already held.
        '''</summary>
        Friend ReadOnly Property err1958() As String
            Get
                Return ResourceManager.GetString("err1958")
            End Get
        End Property
    End Module
End Namespace
