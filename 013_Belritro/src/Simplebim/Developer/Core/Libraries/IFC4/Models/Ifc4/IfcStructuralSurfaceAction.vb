Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for one structural surface action row; adds ProjectedOrTrue and PredefinedType to
    ''' the inherited attributes.
    ''' </summary>
    Public Class IfcStructuralSurfaceAction
        Inherits IfcStructuralAction

        ''' <summary>
        ''' IfcStructuralSurfaceAction
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralsurfaceaction.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralActivity, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcStructuralAction, ifc:isSubTypeOf, ifc:IfcStructuralActivity, owl:Class)
        '''                     constraint(ifc:IfcStructuralSurfaceAction, ifc:isSubTypeOf, ifc:IfcStructuralAction, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets derived wrappers reach the base Boolean constructor; without it a subclass could
        ''' only use the row overload.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Same order as the other wrappers: the Boolean base constructor runs first, then the
        ''' table with this class's fixed id is bound.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(500582)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [8] ProjectedOrTrue as defined in IFC
        ''' </summary>
        Public Property ProjectedOrTrue As String
            Get
                ' Both properties are plain strings; no enumeration values are checked here.
                Return GetStringValue("ProjectedOrTrue")
            End Get
            Set
                SetStringValueIfChanged("ProjectedOrTrue", Value)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [9] PredefinedType as defined in IFC
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property


    End Class

End Namespace
