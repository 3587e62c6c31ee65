Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ' The attribute keys the relationship wrappers below read as ENTITYNAME.ATTRIBUTE, written from
    ' those wrappers: inside each class that name is a holder of its own keys (IFC4 entity.attribute).

    Partial Public Class IfcRelDefinesByType
        ''' <summary>
        ''' A NotInheritable holder whose keys callers reach as
        ''' IfcRelDefinesByType.IFCRELDEFINESBYTYPE.RELATEDOBJECTS. Being Public Const, each value
        ''' is copied into every calling assembly when that assembly compiles, so a changed value
        ''' reaches callers only after they are rebuilt.
        ''' </summary>
        Public NotInheritable Class IFCRELDEFINESBYTYPE
            ''' <summary>
            ''' Every value joins "IFC4:", the entity name, a dot and the attribute name. The entity
            ''' part names the relationship entity itself, here IfcRelDefinesByType, and not the
            ''' objects or type it links.
            ''' </summary>
            Public Const RELATEDOBJECTS As String = "IFC4:IfcRelDefinesByType.RelatedObjects"
            Public Const RELATINGTYPE As String = "IFC4:IfcRelDefinesByType.RelatingType"
        End Class
    End Class

    Partial Public Class IfcRelFillsElement
        ''' <summary>
        ''' Two keys, one for each end of the fill link: the building element that fills and the
        ''' opening it fills.
        ''' </summary>
        Public NotInheritable Class IFCRELFILLSELEMENT
            Public Const RELATEDBUILDINGELEMENT As String = "IFC4:IfcRelFillsElement.RelatedBuildingElement"
            Public Const RELATINGOPENINGELEMENT As String = "IFC4:IfcRelFillsElement.RelatingOpeningElement"
        End Class
    End Class

    Partial Public Class IfcRelFlowControlElements
        Public NotInheritable Class IFCRELFLOWCONTROLELEMENTS
            Public Const RELATEDCONTROLELEMENTS As String = "IFC4:IfcRelFlowControlElements.RelatedControlElements"
            Public Const RELATINGFLOWELEMENT As String = "IFC4:IfcRelFlowControlElements.RelatingFlowElement"
        End Class
    End Class

    Partial Public Class IfcRelInterferesElements
        ''' <summary>
        ''' Four keys here instead of two: beside the two element ends, InterferenceGeometry and
        ''' InterferenceType get keys of their own.
        ''' </summary>
        Public NotInheritable Class IFCRELINTERFERESELEMENTS
            Public Const INTERFERENCEGEOMETRY As String = "IFC4:IfcRelInterferesElements.InterferenceGeometry"
            Public Const INTERFERENCETYPE As String = "IFC4:IfcRelInterferesElements.InterferenceType"
            Public Const RELATEDELEMENT As String = "IFC4:IfcRelInterferesElements.RelatedElement"
            Public Const RELATINGELEMENT As String = "IFC4:IfcRelInterferesElements.RelatingElement"
        End Class
    End Class

    Partial Public Class IfcRelNests
        Public NotInheritable Class IFCRELNESTS
            Public Const RELATEDOBJECTS As String = "IFC4:IfcRelNests.RelatedObjects"
            Public Const RELATINGOBJECT As String = "IFC4:IfcRelNests.RelatingObject"
        End Class
    End Class

    Partial Public Class IfcRelProjectsElement
        Public NotInheritable Class IFCRELPROJECTSELEMENT
            Public Const RELATEDFEATUREELEMENT As String = "IFC4:IfcRelProjectsElement.RelatedFeatureElement"
            Public Const RELATINGELEMENT As String = "IFC4:IfcRelProjectsElement.RelatingElement"
        End Class
    End Class

    Partial Public Class IfcRelReferencedInSpatialStructure
        ''' <summary>
        ''' The holder reuses the entity name in upper case, as every holder here does; its values
        ''' keep the IFC capitalisation.
        ''' </summary>
        Public NotInheritable Class IFCRELREFERENCEDINSPATIALSTRUCTURE
            Public Const RELATEDELEMENTS As String = "IFC4:IfcRelReferencedInSpatialStructure.RelatedElements"
            Public Const RELATINGSTRUCTURE As String = "IFC4:IfcRelReferencedInSpatialStructure.RelatingStructure"
        End Class
    End Class

    Partial Public Class IfcRelSequence
        ''' <summary>
        ''' Five keys, the most of any holder here: the two process ends plus SequenceType, TimeLag
        ''' and UserDefinedSequenceType. Within each holder the constants run in ordinal order of
        ''' their names.
        ''' </summary>
        Public NotInheritable Class IFCRELSEQUENCE
            Public Const RELATEDPROCESS As String = "IFC4:IfcRelSequence.RelatedProcess"
            Public Const RELATINGPROCESS As String = "IFC4:IfcRelSequence.RelatingProcess"
            Public Const SEQUENCETYPE As String = "IFC4:IfcRelSequence.SequenceType"
            Public Const TIMELAG As String = "IFC4:IfcRelSequence.TimeLag"
            Public Const USERDEFINEDSEQUENCETYPE As String = "IFC4:IfcRelSequence.UserDefinedSequenceType"
        End Class
    End Class

End Namespace
