Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a surface feature element; PredefinedType is its only own attribute.
    ''' </summary>
    Public Class IfcSurfaceFeature
        Inherits IfcFeatureElement

        ''' <summary>
        ''' IfcSurfaceFeature
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsurfacefeature.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcElement, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcFeatureElement, ifc:isSubTypeOf, ifc:IfcElement, owl:Class)
        '''                     constraint(ifc:IfcSurfaceFeature, ifc:isSubTypeOf, ifc:IfcFeatureElement, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The Boolean base constructor runs first, then the table with this class's fixed id
            ' is bound.
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(501376)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [9] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' Plain string; values are not checked against an enumeration here.
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


    End Class

End Namespace
