Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveBoundedPlane.
''' <remarks>          
''' An IfcCurveBoundedPlane is an IfcBoundedSurface that is delimited by an IfcCurve and zero or more inner IfcCurves. The implicit outer boundary of the surface is the outer  boundary of the supporting IfcPlane to which it extends infinitely. An IfcCurveBoundedPlane therefore consists of a circular disc of the plane bound by one outer and possibly multiple inner curve boundaries.<br> 
''' IfcCurveBoundedPlane is given by the definition of its boundaries: 
''' <ul> 
''' <li>It performs an intersection of IfcPlane with the outer boundary curve.</li> 
''' <li>The outer boundary curve is intersected with all inner boundary curves.</li> 
''' </ul> 
''' More formally, an IfcCurveBoundedPlane should be defined by a polygonal boundary. All other bounding IfcCurves within an IfcCurveBoundedPlane are implicitly closed, in that the IfcCurve has the same start point as end point.<br> 
''' The direction of the outer boundary is anti-clockwise about the direction of the Z axis of the plane (i.e., the normal of the plane). <br> 
''' The inner boundary curves define the holes; the direction of the inner boundaries should be clockwise about the Z axis of the plane (i.e., the normal of the plane). <br> 
''' NOTE Mathematically the direction of the inner boundary curves should be opposing to the outer boundary. Because the IfcCurveBoundedPlane may not have any self intersections the direction of inner curve boundary segments is opposing to the direction of the outer boundary curve segments in the overlapping domain. This is the clockwise direction.<br> 
''' <img src="..\chunk\IfcCurveBoundedPlane.png" style="max-width: 1000px; max-height: 1000px;" alt="IfcCurveBoundedPlane"> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
'''  <tr> 
'''     <td>BasisSurface</td> 
'''     <td><a href="lexical/IfcPlane.htm">IfcPlane</a></td> 
'''     <td>The basis supporting surface that is bound by the IfcCurveBoundedPlane passed to the subtype of IfcSurface.</td> 
'''  </tr> 
'''  <tr> 
'''     <td>OuterBoundary</td> 
'''     <td><a href="lexical/IfcCurve.htm">IfcCurve</a></td> 
'''     <td>An IfcCurve (or the IfcBoundaryCurve as a special case of IfcCurve) representing the outer boundary of the bounded surface.</td> 
'''  </tr> 
'''  <tr> 
'''     <td>InnerBoundaries (optional)</td> 
'''     <td>SET [0:?] OF <a href="lexical/IfcCurve.htm">IfcCurve</a></td> 
'''     <td>Set of IfcCurve (or the IfcBoundaryCurve as a special case of IfcCurve) representing the inner boundaries (holes) of the bounded surface.</td> 
'''  </tr> 
''' </table> 
''' <br> 
''' <strong>Formal Propositions</strong> 
''' <table>
''' <caption>WR1: BasisSurfaceDimension</caption>
'''  <tr> 
'''     <td>WR1</td> 
'''     <td>BasisSurfaceDimension</td> 
'''     <td>The basis surface is of dimension two.</td> 
'''  </tr> 
''' </table> 
''' NOTE TO WR1: The IfcPlane is by definition in three dimensions.<br> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveBoundedPlane
''' SUBTYPE OF (IfcBoundedSurface);
'''  BasisSurface : IfcPlane;
'''  OuterBoundary : IfcCurve;
'''  InnerBoundaries : SET [0:?] OF IfcCurve;
''' WHERE
'''  WR1: SELF\IfcSurface.Dim = 2;
'''END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveBoundedPlane
    Inherits IfcBoundedSurface

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. Unlike the model constructor, no table is looked up by name on
        ' this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        ' MyBase.New must be the first statement in a constructor, so the table below can only be
        ' bound after the empty base exists.
        MyBase.New(True)

        ' This key must equal the model's table name exactly. It matches the class name here.
        Dim tName As String = "IfcCurveBoundedPlane"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: The basis supporting surface that is bound by the IfcCurveBoundedPlane passed to the subtype of IfcSurface.
    ''' </summary
    Public Property BasisSurface As IfcPlane
        Get
            ' TryCast returns Nothing rather than throwing when the wrapper is Nothing or is not
            ' an IfcPlane.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("BasisSurface")), IfcPlane)
        End Get
        Set(ByVal value As IfcPlane)
            ' value must not be Nothing. Its Row is read directly, so Nothing raises a
            ' NullReferenceException before anything is written.
            MyBase.SetReferencedRow("BasisSurface", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: An IfcCurve (or the IfcBoundaryCurve as a special case of IfcCurve) representing the outer boundary of the bounded surface.
    ''' </summary
    Public Property OuterBoundary As IfcCurve
        Get
            ' Any IfcCurve subtype is returned as is. A wrapper of any other type reads as
            ' Nothing.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("OuterBoundary")), IfcCurve)
        End Get
        Set(ByVal value As IfcCurve)
            ' Any IfcCurve subtype is accepted. value must not be Nothing.
            MyBase.SetReferencedRow("OuterBoundary", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: Set of IfcCurve (or the IfcBoundaryCurve as a special case of IfcCurve) representing the inner boundaries (holes) of the bounded surface.
    ''' </summary
    Public Property InnerBoundaries As List(Of IfcCurve)
        Get
            ' A fresh list is built on every read. Adding to or removing from it does not change
            ' the stored references; assign the property to write.
            Dim result As New List(Of IfcCurve)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("InnerBoundaries")
            ' A Nothing or empty row list gives an empty list, never Nothing.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim RelatingWrapper As Ifc4Base = Ifc4.Factory.GetWrapper(row)
                    ' Rows that do not wrap to an IfcCurve are skipped silently. For example, 3
                    ' stored rows with one of another type give a list of 2, in stored order.
                    If RelatingWrapper IsNot Nothing AndAlso TypeOf RelatingWrapper Is IfcCurve Then
                        result.Add(DirectCast(RelatingWrapper, IfcCurve))
                    End If
                Next
            End If
            Return result
        End Get
        Set(ByVal value As List(Of IfcCurve))
            ' The whole stored list is replaced, keeping the given order and any duplicates.
            Dim rows As New List(Of Row)
            ' value and each of its items must not be Nothing. An empty list writes an empty
            ' reference list.
            For Each listitem In value
                rows.Add(listitem.Row)
            Next
            MyBase.SetReferencedRowList("InnerBoundaries", rows)
        End Set
    End Property


#End Region

End Class

End Namespace
