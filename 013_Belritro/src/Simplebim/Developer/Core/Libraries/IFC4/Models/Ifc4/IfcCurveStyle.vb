Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveStyle.
''' <remarks>          
''' An IfcCurveStyle defines the line, color and width used for the curve rendering. The curve style shall be used within an IfcStyledItem for defining the style of a curve.where a SURFACE-STYLE-ELEMENT-SELECT is given, any back surface style defined within an IfcSurfaceStyle that is part of the list of Styles is ignored.<br> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveStyle
''' SUBTYPE OF (IfcPresentationStyle);
'''  CurveFont : OPTIONAL IfcCurveStyleFontSelect;
'''  CurveWidth : OPTIONAL IfcSizeSelect;
'''  CurveColour : OPTIONAL IfcColour;
'''  ModelOrDraughting : OPTIONAL BOOLEAN;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveStyle
    Inherits IfcPresentationStyle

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

        ' MyBase.New must run first, so the table is bound only after the empty base is made.
        MyBase.New(True)

        ' This key must match the model's table name.
        Dim tName As String = "IfcCurveStyle"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property CurveFont As Ifc4Base
        Get
            ' The attribute is select-typed, so the wrapper comes back as Ifc4Base with no cast.
            ' Callers test the concrete type.
            Return Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("CurveFont"))
        End Get
        Set(ByVal value As Ifc4Base)
            ' No type check is made, so any Ifc4Base row is stored. value must not be Nothing.
            MyBase.SetReferencedRow("CurveFont", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property CurveColour As Ifc4Base
        Get
            ' Handled as an uncast select, the same way as CurveFont.
            Return Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("CurveColour"))
        End Get
        Set(ByVal value As Ifc4Base)
            ' value must not be Nothing, since its Row is read directly.
            MyBase.SetReferencedRow("CurveColour", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: If given and set to TRUE, the style defines either a model style or a draughting style. Model styles report the geometric style used within the 3D model geometry (colour, transparency, etc.). In addition to the geometric style applied to the curve geometry, draughting style attributes (as e.g. the line width) can be assigned. Draughting styles are used in drawings projected from the 3D models. By default, this parameter is set to TRUE.
    ''' </summary
    Public Property ModelOrDraughting As System.Nullable(Of Boolean)
        Get
            ' The property type allows Nothing as well as True and False.
            Return MyBase.GetBooleanValue("ModelOrDraughting")
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            MyBase.SetBooleanValueIfChanged("ModelOrDraughting", value)
        End Set
    End Property


#End Region

End Class

End Namespace
