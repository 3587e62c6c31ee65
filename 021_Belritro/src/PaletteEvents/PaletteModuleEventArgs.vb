Imports Belritro.simplebim.Developer.Desktop
Namespace PaletteEvents
''' <summary>
''' Contains information about the components that are halted from activation, in the event of requiting modules 
''' which communicate data or recieve such information from the current component.
''' </summary>
''' <remarks></remarks>
Friend Class PaletteModuleEventArgs

    Inherits EventArgs
#Region "Constructors"


    ''' <summary>
    ''' Both values are stored as given, without checks, so GetPaletteModule may return Nothing.
    ''' </summary>
    Friend Sub New(activationState As PaletteActivationState,
                   paletteModule As IPaletteModule)
        Me._activationState = activationState
        Me._paletteModule = paletteModule
    End Sub
    
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the PaletteModule
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPaletteModule() As IPaletteModule
        Return DirectCast(_paletteModule, IPaletteModule)
    End Function

    ''' <summary>
    ''' Gets the module handler
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSource() As PaletteActivationState
        ' This returns the activation state passed to the constructor, not the event sender.
        Return _activationState
    End Function

#End Region

#Region "Private Variables"

    Private _paletteModule As Object
    Private _activationState As PaletteActivationState

#End Region
  

End Class

End Namespace
