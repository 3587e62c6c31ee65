Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveStyleFontPattern.
''' <remarks>          
''' The font pattern defines by its attributes a visible segment length to draw, e.g. a line, and a width of a gap in the drawing to be expected. This type is part of a font definition for documentation purposes 
''' (e.g. for underground cables).<br> 
''' <img src="..\chunk\IfcCurveStyleFontPattern.png" style="max-width: 1000px; max-height: 1000px;" alt="IfcCurveStyleFontPattern"> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
'''  <tr> 
'''     <td>VisibleSegmentLength</td> 
'''     <td>IfcPositiveLengthMeasure</td> 
'''     <td>The length of the segment to be drawn. It is measured in unit that is defined in assigned length unit.</td> 
'''  </tr> 
'''  <tr> 
'''     <td>InvisibleSegmentLength</td> 
'''     <td>IfcPositiveLengthMeasure</td> 
'''     <td>The width of a gap to be expected. It is measured in unit that is defined in assigned length unit.</td> 
'''  </tr> 
''' </table> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveStyleFontPattern
''' SUBTYPE OF (IfcPresentationItem);
'''  VisibleSegmentLength : IfcPositiveLengthMeasure;
'''  InvisibleSegmentLength : IfcPositiveLengthMeasure;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveStyleFontPattern
    Inherits IfcPresentationItem

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. No table lookup by name happens on this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        ' MyBase.New has to be the first statement, so the table is bound only after the empty
        ' base exists.
        MyBase.New(True)

        ' This key must match the model's table name exactly.
        Dim tName As String = "IfcCurveStyleFontPattern"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: The length of the segment to be drawn. It is measured in unit that is defined in assigned length unit.
    ''' </summary
    Public Property VisibleSegmentLength As System.Nullable(Of Double)
        Get
            ' Uses the measure accessor. REAL attributes such as CurveFontScaling and ExchangeRate
            ' use GetDoubleValue instead, so the accessor follows the declared type.
            Return MyBase.GetMeasureValue("VisibleSegmentLength")
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            ' This property makes no range check, so a zero or negative length is passed on to the
            ' column setter as given.
            MyBase.SetMeasureValueIfChanged("VisibleSegmentLength", value)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: The width of a gap to be expected. It is measured in unit that is defined in assigned length unit.
    ''' </summary
    Public Property InvisibleSegmentLength As System.Nullable(Of Double)
        Get
            ' Uses the same measure accessor as the visible length, since both have the same
            ' declared type.
            Return MyBase.GetMeasureValue("InvisibleSegmentLength")
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            ' The gap length has no range check in this class either.
            MyBase.SetMeasureValueIfChanged("InvisibleSegmentLength", value)
        End Set
    End Property


#End Region

End Class

End Namespace
