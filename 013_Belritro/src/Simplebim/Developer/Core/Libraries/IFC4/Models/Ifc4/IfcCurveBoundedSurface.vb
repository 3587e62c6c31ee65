Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveBoundedSurface.
''' <remarks>          
''' The IfcCurveBoundedSurface is an IfcBoundedSurface defined by a surface to provide the basis surface, IfcSurface, with a set of outer and inner IfcBoundaryCurves, forming the boundary. Note that the implicit outer boundary of the surface is the outer boundary of the basis surface IfcSurface.<br> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveBoundedSurface
''' SUBTYPE OF (IfcBoundedSurface);
'''  BasisSurface : IfcSurface;
'''  Boundaries : SET [1:?] OF IfcBoundaryCurve;
'''  ImplicitOuter : BOOLEAN;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveBoundedSurface
    Inherits IfcBoundedSurface

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. No table is looked up by name on this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        MyBase.New(True)

        ' This key must equal the model's table name for this entity.
        Dim tName As String = "IfcCurveBoundedSurface"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: The basis supporting surface that is bound by a boundary curve.
    ''' </summary>
    Public Property BasisSurface As IfcSurface
        Get
            ' Any IfcSurface subtype is returned. A wrapper of another type reads as Nothing.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("BasisSurface")), IfcSurface)
        End Get
        Set(ByVal value As IfcSurface)
            ' value must not be Nothing, since its Row is read directly.
            MyBase.SetReferencedRow("BasisSurface", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: Set of IfcBoundaryCurve representing the outer and inner boundaries of the bounded surface.
    ''' </summary>
    Public Property Boundaries As List(Of IfcBoundaryCurve)
        Get
            ' Built fresh on each read. Edits to the returned list are not stored until the list
            ' is assigned back.
            Dim result As New List(Of IfcBoundaryCurve)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("Boundaries")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim RelatingWrapper As Ifc4Base = Ifc4.Factory.GetWrapper(row)
                    ' Rows that are not IfcBoundaryCurve are dropped, so the count can be lower
                    ' than the stored row count. For example, 4 rows with one of another type give
                    ' 3.
                    If RelatingWrapper IsNot Nothing AndAlso TypeOf RelatingWrapper Is IfcBoundaryCurve Then
                        result.Add(DirectCast(RelatingWrapper, IfcBoundaryCurve))
                    End If
                Next
            End If
            Return result
        End Get
        Set(ByVal value As List(Of IfcBoundaryCurve))
            ' Replaces the whole list in the given order. value and its items must not be Nothing.
            Dim rows As New List(Of Row)
            For Each listitem In value
                rows.Add(listitem.Row)
            Next
            MyBase.SetReferencedRowList("Boundaries", rows)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: An indication whether the outer boundary is implicitly given by the whole domain of the basis surface.
    ''' </summary>
    Public Property ImplicitOuter As System.Nullable(Of Boolean)
        Get
            ' The property type allows Nothing besides True and False.
            Return MyBase.GetBooleanValue("ImplicitOuter")
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            MyBase.SetBooleanValueIfChanged("ImplicitOuter", value)
        End Set
    End Property


#End Region

End Class

End Namespace
