Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a structural surface member; IfcStructuralSurfaceMemberVarying derives from it.
    ''' </summary>
    Public Class IfcStructuralSurfaceMember
        Inherits IfcStructuralMember

        ''' <summary>
        ''' IfcStructuralSurfaceMember
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralsurfacemember.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralItem, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcStructuralMember, ifc:isSubTypeOf, ifc:IfcStructuralItem, owl:Class)
        '''                     constraint(ifc:IfcStructuralSurfaceMember, ifc:isSubTypeOf, ifc:IfcStructuralMember, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Required by IfcStructuralSurfaceMemberVarying, whose model constructor calls
        ''' MyBase.New(True); removing it breaks that class.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(500722)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [7] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [8] Thickness as defined in IFC
        ''' </summary>
        Public Property Thickness As Double?
            Get
                ' Read and written through the measure accessors rather than the plain double
                ' ones; getter and setter must stay on the same pair.
                Return GetMeasureValue("Thickness")
            End Get
            Set
                SetMeasureValueIfChanged("Thickness", Value)
            End Set
        End Property


    End Class

End Namespace
