Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ' Table and attribute keys the wrappers of this namespace read as Class.TableCode,
    ' Class.DefaultTableName, Class.PropDefX and Class.Properties.X, written from those
    ' wrappers: the entity key and the entity attribute keys of the IFC identities.

    Partial Public Class IfcStructuralCurveAction
        ''' <summary>
        ''' Holds string constants for structural IFC4 entities: each class has a table key and a
        ''' nested Properties class with one key per attribute. A table key is "IFC4:" plus the
        ''' entity name. An attribute key appends a dot and the attribute name to that, so every key
        ''' carries both names. The classes are Partial, so these constants merge with any members
        ''' the same classes declare elsewhere in the namespace. Being Const, the values are
        ''' compiled into calling code, so callers must be rebuilt after a value changes.
        ''' </summary>
        Public Const TableCode As String = "IFC4:IfcStructuralCurveAction"
        ''' <summary>
        ''' Nesting lets attribute keys read as Class.Properties.X while the class itself keeps
        ''' TableCode.
        ''' </summary>
        Public Class Properties
            ''' <summary>
            ''' Traced example: the prefix IFC4:, then the entity IfcStructuralCurveAction, a dot,
            ''' and the attribute PredefinedType.
            ''' </summary>
            Public Const PredefinedType As String = "IFC4:IfcStructuralCurveAction.PredefinedType"
            Public Const ProjectedOrTrue As String = "IFC4:IfcStructuralCurveAction.ProjectedOrTrue"
        End Class
    End Class

    Partial Public Class IfcStructuralCurveConnection
        Public Const TableCode As String = "IFC4:IfcStructuralCurveConnection"
        Public Class Properties
            Public Const Axis As String = "IFC4:IfcStructuralCurveConnection.Axis"
        End Class
    End Class

    Partial Public Class IfcStructuralCurveMember
        Public Const TableCode As String = "IFC4:IfcStructuralCurveMember"
        Public Class Properties
            ''' <summary>
            ''' The Axis attribute also appears under IfcStructuralCurveConnection, and the
            ''' differing entity prefix keeps the two keys distinct.
            ''' </summary>
            Public Const Axis As String = "IFC4:IfcStructuralCurveMember.Axis"
            Public Const PredefinedType As String = "IFC4:IfcStructuralCurveMember.PredefinedType"
        End Class
    End Class

    Partial Public Class IfcStructuralCurveMemberVarying
        ''' <summary>
        ''' This class declares only a table key and no Properties class.
        ''' </summary>
        Public Const TableCode As String = "IFC4:IfcStructuralCurveMemberVarying"
    End Class

    Partial Public Class IfcStructuralCurveReaction
        Public Const TableCode As String = "IFC4:IfcStructuralCurveReaction"
        Public Class Properties
            Public Const PredefinedType As String = "IFC4:IfcStructuralCurveReaction.PredefinedType"
        End Class
    End Class

    Partial Public Class IfcStructuralLinearAction
        Public Const TableCode As String = "IFC4:IfcStructuralLinearAction"
    End Class

    Partial Public Class IfcStructuralLoad
        ''' <summary>
        ''' Unlike its neighbours, this class declares attribute keys but no TableCode.
        ''' </summary>
        Public Class Properties
            Public Const Name As String = "IFC4:IfcStructuralLoad.Name"
        End Class
    End Class

    Partial Public Class IfcStructuralLoadCase
        Public Const TableCode As String = "IFC4:IfcStructuralLoadCase"
        Public Class Properties
            Public Const SelfWeightCoefficients As String = "IFC4:IfcStructuralLoadCase.SelfWeightCoefficients"
        End Class
    End Class

    Partial Public Class IfcStructuralLoadConfiguration
        Public Const TableCode As String = "IFC4:IfcStructuralLoadConfiguration"
        Public Class Properties
            ''' <summary>
            ''' Locations and Values share the entity prefix and differ only after the dot.
            ''' </summary>
            Public Const Locations As String = "IFC4:IfcStructuralLoadConfiguration.Locations"
            Public Const Values As String = "IFC4:IfcStructuralLoadConfiguration.Values"
        End Class
    End Class

    Partial Public Class IfcStructuralLoadGroup
        Public Const TableCode As String = "IFC4:IfcStructuralLoadGroup"
        Public Class Properties
            Public Const ActionSource As String = "IFC4:IfcStructuralLoadGroup.ActionSource"
            Public Const ActionType As String = "IFC4:IfcStructuralLoadGroup.ActionType"
            Public Const Coefficient As String = "IFC4:IfcStructuralLoadGroup.Coefficient"
            Public Const PredefinedType As String = "IFC4:IfcStructuralLoadGroup.PredefinedType"
            Public Const Purpose As String = "IFC4:IfcStructuralLoadGroup.Purpose"
        End Class
    End Class

    Partial Public Class IfcStructuralLoadLinearForce
        Public Const TableCode As String = "IFC4:IfcStructuralLoadLinearForce"
        Public Class Properties
            ''' <summary>
            ''' The six keys cover force and moment, each along X, Y and Z, and all follow the same
            ''' prefix pattern.
            ''' </summary>
            Public Const LinearForceX As String = "IFC4:IfcStructuralLoadLinearForce.LinearForceX"
            Public Const LinearForceY As String = "IFC4:IfcStructuralLoadLinearForce.LinearForceY"
            Public Const LinearForceZ As String = "IFC4:IfcStructuralLoadLinearForce.LinearForceZ"
            Public Const LinearMomentX As String = "IFC4:IfcStructuralLoadLinearForce.LinearMomentX"
            Public Const LinearMomentY As String = "IFC4:IfcStructuralLoadLinearForce.LinearMomentY"
            Public Const LinearMomentZ As String = "IFC4:IfcStructuralLoadLinearForce.LinearMomentZ"
        End Class
    End Class

End Namespace
