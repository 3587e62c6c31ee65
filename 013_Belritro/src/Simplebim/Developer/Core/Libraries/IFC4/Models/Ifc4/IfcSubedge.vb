Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a subedge; adds ParentEdge to what IfcEdge provides.
    ''' </summary>
    Public Class IfcSubedge
        Inherits IfcEdge

        ''' <summary>
        ''' IfcSubedge
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsubedge.htm
        ''' Ontology:
        ''' constraint(ifc:IfcTopologicalRepresentationItem, ifc:isSubTypeOf, ifc:IfcRepresentationItem, owl:Class)
        '''      constraint(ifc:IfcEdge, ifc:isSubTypeOf, ifc:IfcTopologicalRepresentationItem, owl:Class)
        '''           constraint(ifc:IfcSubedge, ifc:isSubTypeOf, ifc:IfcEdge, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(483038)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [3] ParentEdge as defined in IFC
        ''' </summary>
        Public Property ParentEdge As IfcEdge
            Get
                Dim r As Ifc4Base = GetWrapper(GetReferencedRow("ParentEdge"))
                ' TypeOf accepts any IfcEdge, including another IfcSubedge; other wrapper types
                ' yield Nothing.
                If r IsNot Nothing AndAlso TypeOf r Is IfcEdge Then
                    Return DirectCast(r, IfcEdge)
                End If
                Return Nothing
            End Get
            Set
                ' Only the edge's row is stored; the wrapper itself is not kept.
                SetReferencedRow("ParentEdge", Value.Row)
            End Set
        End Property


    End Class

End Namespace
