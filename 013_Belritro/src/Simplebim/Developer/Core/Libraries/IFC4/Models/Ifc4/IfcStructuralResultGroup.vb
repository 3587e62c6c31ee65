Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper over one row of the structural result group table; each property reads or writes one
    ''' named attribute of that row.
    ''' </summary>
    Public Class IfcStructuralResultGroup
        Inherits IfcGroup

        ''' <summary>
        ''' IfcStructuralResultGroup
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralresultgroup.htm
        ''' Ontology:
        '''      constraint(ifc:IfcGroup, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralResultGroup, ifc:isSubTypeOf, ifc:IfcGroup, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a wrapper for a new entity. The base is built through its Boolean overload
        ''' instead of from a row, and only then is this class's table bound.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' The table id is fixed for this class; every wrapper here uses a different one.
            Dim t As Table = model.Tables.Item(500520)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [6] TheoryType as defined in IFC
        ''' </summary>
        Public Property TheoryType As String
            Get
                Return GetStringValue("TheoryType")
            End Get
            Set
                SetStringValueIfChanged("TheoryType", Value)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [7] ResultForLoadGroup as defined in IFC
        ''' </summary>
        Public Property ResultForLoadGroup As IfcStructuralLoadGroup
            Get
                ' A reference that has no wrapper, or whose wrapper is not a load group, yields
                ' Nothing rather than a cast error.
                Dim r As Ifc4Base = GetWrapper(GetReferencedRow("ResultForLoadGroup"))
                If r IsNot Nothing AndAlso TypeOf r Is IfcStructuralLoadGroup Then
                    Return DirectCast(r, IfcStructuralLoadGroup)
                End If
                Return Nothing
            End Get
            Set
                ' Only the row is stored; the wrapper passed in is not kept.
                SetReferencedRow("ResultForLoadGroup", If(Value Is Nothing, Nothing, Value.Row))
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [8] IsLinear as defined in IFC
        ''' </summary>
        Public Property IsLinear As Boolean?
            Get
                ' Nullable, so callers must handle Nothing as well as True and False.
                Return GetBooleanValue("IsLinear")
            End Get
            Set
                SetBooleanValueIfChanged("IsLinear", Value)
            End Set
        End Property


    End Class

End Namespace
