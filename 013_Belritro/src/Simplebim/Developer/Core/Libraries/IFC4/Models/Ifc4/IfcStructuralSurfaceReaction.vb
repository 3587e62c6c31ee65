Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a structural surface reaction; only PredefinedType is added here.
    ''' </summary>
    Public Class IfcStructuralSurfaceReaction
        Inherits IfcStructuralReaction

        ''' <summary>
        ''' IfcStructuralSurfaceReaction
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralsurfacereaction.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralActivity, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcStructuralReaction, ifc:isSubTypeOf, ifc:IfcStructuralActivity, owl:Class)
        '''                     constraint(ifc:IfcStructuralSurfaceReaction, ifc:isSubTypeOf, ifc:IfcStructuralReaction, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The Boolean base constructor runs first, then the table with this class's fixed id
            ' is bound; every wrapper here uses this order.
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(500868)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [9] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' Stored as a plain string; allowed values are not checked here.
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


    End Class

End Namespace
