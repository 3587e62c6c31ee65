Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper for a solid swept along Directrix on ReferenceSurface, between StartParam and
    ''' EndParam.
    ''' </summary>
    Public Class IfcSurfaceCurveSweptAreaSolid
        Inherits IfcSweptAreaSolid

        ''' <summary>
        ''' IfcSurfaceCurveSweptAreaSolid
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsurfacecurvesweptareasolid.htm
        ''' Ontology:
        ''' constraint(ifc:IfcSolidModel, ifc:isSubTypeOf, ifc:IfcGeometricRepresentationItem, owl:Class)
        '''      constraint(ifc:IfcSweptAreaSolid, ifc:isSubTypeOf, ifc:IfcSolidModel, owl:Class)
        '''           constraint(ifc:IfcSurfaceCurveSweptAreaSolid, ifc:isSubTypeOf, ifc:IfcSweptAreaSolid, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(471518)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [3] Directrix as defined in IFC
        ''' </summary>
        Public Property Directrix As IfcCurve
            Get
                Dim r As Ifc4Base = GetWrapper(GetReferencedRow("Directrix"))
                ' Any IfcCurve subclass passes; other types yield Nothing.
                If r IsNot Nothing AndAlso TypeOf r Is IfcCurve Then
                    Return DirectCast(r, IfcCurve)
                End If
                Return Nothing
            End Get
            Set
                ' Only the row of the curve is stored.
                SetReferencedRow("Directrix", Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [4] StartParam as defined in IFC
        ''' </summary>
        Public Property StartParam As Double?
            Get
                ' Uses the plain double accessors, unlike Thickness on surface members, which uses
                ' the measure accessors. Nothing here checks StartParam against EndParam.
                Return GetDoubleValue("StartParam")
            End Get
            Set
                SetDoubleValueIfChanged("StartParam", Value)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [5] EndParam as defined in IFC
        ''' </summary>
        Public Property EndParam As Double?
            Get
                Return GetDoubleValue("EndParam")
            End Get
            Set
                SetDoubleValueIfChanged("EndParam", Value)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [6] ReferenceSurface as defined in IFC
        ''' </summary>
        Public Property ReferenceSurface As IfcSurface
            Get
                Dim r As Ifc4Base = GetWrapper(GetReferencedRow("ReferenceSurface"))
                ' IfcSurface is MustInherit, so a result other than Nothing is always a wrapper of
                ' a concrete subclass.
                If r IsNot Nothing AndAlso TypeOf r Is IfcSurface Then
                    Return DirectCast(r, IfcSurface)
                End If
                Return Nothing
            End Get
            Set
                SetReferencedRow("ReferenceSurface", Value.Row)
            End Set
        End Property


    End Class

End Namespace
