Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a subcontract resource; PredefinedType is its only own attribute.
    ''' </summary>
    Public Class IfcSubContractResource
        Inherits IfcConstructionResource

        ''' <summary>
        ''' IfcSubContractResource
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsubcontractresource.htm
        ''' Ontology:
        '''      constraint(ifc:IfcResource, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcConstructionResource, ifc:isSubTypeOf, ifc:IfcResource, owl:Class)
        '''                constraint(ifc:IfcSubContractResource, ifc:isSubTypeOf, ifc:IfcConstructionResource, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The Boolean base constructor runs first, then this class's fixed table is bound;
            ' IfcSubContractResourceType uses a different table.
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(493444)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [12] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' Plain string; allowed values are not checked here.
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


    End Class

End Namespace
