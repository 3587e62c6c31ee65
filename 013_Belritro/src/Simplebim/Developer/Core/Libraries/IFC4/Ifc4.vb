Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary> 
    ''' This class contains a class hierarchy and provides a framework for reading or creating Ifc4 files based on the DataCube core framework.
    ''' </summary> 
    ''' <remarks> This library is based on IFC4 schema. This means it can be used to consume Ifc4 files and it can create new Ifc4 files.
    ''' It can also be used to extend or change the current model and it can be used as base for creating MVD's. This library has the further
    ''' goal to provide other relatet libraries like IfcToDcTransformer, Ifc4ToIfc2x3Transformer, ... to provide end-to-end interoperability.
    ''' </remarks> 
    Partial Public Class Ifc4
        Inherits Library

        Public Sub New()
            ' This identity string must stay equal to the one AttributeIdentities passes to
            ' ByIdentity; renaming it on only one side breaks that lookup. Constructing the
            ' library sets only its identity and this flag, and never calls the define methods
            ' below.
            MyBase.setIdentity("IFC4")
            Me.allowMultipleObjectDefinitions = True
        End Sub

        Public Sub defineAttributes()
        End Sub

        Public Sub defineObjects()
        End Sub

#Region "Object Definitions"
        'Create hierarchy
        Partial Public Class AreaMeasure : Inherits ValueMeasure : End Class
        Partial Public Class ComplexNumberMeasure : Inherits ValueMeasure : End Class
        Partial Public Class CountMeasure : Inherits NumericMeasure : End Class
        Partial Public Class DescriptiveMeasure : Inherits ValueMeasure : End Class
        Partial Public Class NormalisedRatioMeasure : Inherits RatioMeasure : End Class
        Partial Public Class PositiveRatioMeasure : Inherits RatioMeasure : End Class

#End Region

    End Class

End Namespace
