Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveStyleFontAndScaling.
''' <remarks>          
''' The curve style font and scaling defines by its attributes a structured pattern of line segments and gaps between segments within a scaling of the font.<br> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveStyleFontAndScaling
''' SUBTYPE OF (IfcPresentationItem);
'''  Name : OPTIONAL IfcLabel;
'''  CurveFont : IfcCurveStyleFontSelect;
'''  CurveFontScaling : REAL;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveStyleFontAndScaling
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

        ' The base is created first and the table bound second, because MyBase.New must be the
        ' first statement.
        MyBase.New(True)

        ' This key must match the model's table name.
        Dim tName As String = "IfcCurveStyleFontAndScaling"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property Name As String
        Get
            Return MyBase.GetStringValue("Name")
        End Get
        Set(ByVal value As String)
            MyBase.SetStringValueIfChanged("Name", value)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property CurveFont As Ifc4Base
        Get
            ' Returned as Ifc4Base with no cast because the attribute is a select type. Callers
            ' test the concrete type themselves.
            Return Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("CurveFont"))
        End Get
        Set(ByVal value As Ifc4Base)
            ' Any Ifc4Base is accepted here, not only font types. value must not be Nothing.
            MyBase.SetReferencedRow("CurveFont", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: This defines any further scaling factor, which is applied to the curve surrounding. The CurveFontScaling factor is applied in the curve local Coordinate System, such that the scaling origin in the basis curve is located at the start of the curve segment whose style is to be drawn.
    ''' </summary
    Public Property CurveFontScaling As System.Nullable(Of Double)
        Get
            ' Uses the plain double accessor for this REAL factor, unlike the measure accessor
            ' used for pattern lengths.
            Return MyBase.GetDoubleValue("CurveFontScaling")
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            MyBase.SetDoubleValueIfChanged("CurveFontScaling", value)
        End Set
    End Property


#End Region

End Class

End Namespace
