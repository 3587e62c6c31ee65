Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
''' <summary>
''' Entity type names the importer looks up in the IFC2x3 inheritance hierarchy classification.
''' </summary>
Friend Module GlobalDravarex

    ''' <summary>The root entity of every object with a GlobalId.</summary>
    Friend Const ROOTTYPEID As String = "IfcRoot"

    ''' <summary>The declaring relationship the classified entity ids are collected from.</summary>
    Friend Const RELDECLARESEXPENSETYPEID As String = "IfcRelDeclares"

End Module
End Namespace
