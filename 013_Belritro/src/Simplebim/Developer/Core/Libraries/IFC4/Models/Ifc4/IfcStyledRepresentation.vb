' Declares a concrete row-backed wrapper and its abstract base. The wrapper either wraps an
' existing Row or, given a Model, runs the base Boolean constructor and then binds itself to a
' table taken from that model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcStyledRepresentation
        Inherits IfcStyleModel

        ''' <summary>
        ''' IfcStyledRepresentation
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstyledrepresentation.htm
        ''' Ontology:
        ''' constraint(ifc:IfcRepresentation, ifc:isSubTypeOf, URIRef("https://w3id.org/digitalbuildings/ifc/core/entity#Collection"), owl:Class)
        '''      constraint(ifc:IfcStyleModel, ifc:isSubTypeOf, ifc:IfcRepresentation, owl:Class)
        '''           constraint(ifc:IfcStyledRepresentation, ifc:isSubTypeOf, ifc:IfcStyleModel, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' The table comes from model.Tables by a fixed key, and SetTable then attaches this
            ' instance to it.
            Dim t As Table = model.Tables.Item(481242)
            SetTable(t, False)
        End Sub

    End Class

    ''' <summary>
    ''' Abstract, and both protected constructors just forward to IfcRepresentation.
    ''' </summary>
    Public MustInherit Class IfcStyleModel
        Inherits IfcRepresentation

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class

End Namespace
