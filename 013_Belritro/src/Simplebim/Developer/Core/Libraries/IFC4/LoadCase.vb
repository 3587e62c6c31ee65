Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' A load case shall represent a group or combination of loads to be applied simultaneously with absolute (not factored) magnitudes. A given class 
    ''' of loads, such as live load, wind, dead load or seismic may contain multiple load cases.
    ''' EXAMPLE: a typical floor loading, a special situation for the roof, or snow drifting
    ''' Loads in each IfcLoadCase are intended to occur simultaneously, and do not represent simultaneous loading from all components within eithera 
    ''' class or member. Therefore, statements regarding advantageous or unfavorable loads such as relate to gravity and dead load do not in this 
    ''' context belong in an IfcLoadCase.
    ''' It shall not be used for a single load, such as the own weight of the modeled members (see IfcMeasureWithUnit, 3.3.24.1).
    ''' </summary>
    Partial Public Class LoadCase
        Inherits ProfileProperties

    End Class

End Namespace
