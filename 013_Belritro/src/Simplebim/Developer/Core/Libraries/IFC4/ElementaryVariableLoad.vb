Namespace Simplebim.Developer.Core.Libraries.IFC4
    ''' <summary> 
    ''' An IfcElementaryVariableLoad is a type of IfcElementaryLoad that describes the resulting loading magnitudes 
    ''' of an IfcLoadResponse for a linear spatial arrangement of a set of IfcAppliedLoads. Magnitudes such as largest 
    ''' and smallest positive and negative bending moments are represented as they occur along a line without applying some
    ''' geometrical combination.
    ''' 
    ''' ElementaryVariableLoad dataset derived from IfcElementaryLoad.
    ''' </summary> 
    Partial Public Class ElementaryVariableLoad
        Inherits ElementaryLoad

    End Class
End Namespace
