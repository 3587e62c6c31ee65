Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Type-level counterpart of IfcSubContractResource, with its own table and its own
    ''' PredefinedType attribute.
    ''' </summary>
    Public Class IfcSubContractResourceType
        Inherits IfcConstructionResourceType

        ''' <summary>
        ''' IfcSubContractResourceType
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsubcontractresourcetype.htm
        ''' Ontology:
        '''      constraint(ifc:IfcTypeResource, ifc:isSubTypeOf, ifc:IfcTypeObject, owl:Class)
        '''           constraint(ifc:IfcConstructionResourceType, ifc:isSubTypeOf, ifc:IfcTypeResource, owl:Class)
        '''                constraint(ifc:IfcSubContractResourceType, ifc:isSubTypeOf, ifc:IfcConstructionResourceType, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Fixed table id for this class, separate from the one IfcSubContractResource uses.
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(493502)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [10] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' The attribute index is 10 here and 12 on the occurrence; only the name is used
                ' to read and write it.
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


    End Class

End Namespace
