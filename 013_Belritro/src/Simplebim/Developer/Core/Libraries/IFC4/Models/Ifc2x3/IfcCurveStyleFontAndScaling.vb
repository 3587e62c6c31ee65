' Wraps an IfcCurveStyleFontAndScaling row that holds a name, an untyped font reference and a
' nullable scaling factor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcCurveStyleFontAndScaling
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(Tables.IfcCurveStyleFontAndScaling)
            Me.SetTable(table, False)
        End Sub

        Public Property Name As String
            Get
                Return Me.GetStringValue(Columns.IfcCurveStyleFontAndScaling_Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(Columns.IfcCurveStyleFontAndScaling_Name, value)
            End Set
        End Property

        ''' <summary>
        ''' No type filter is applied here. Any wrapper the Factory returns for the referenced row
        ''' comes back, and any Ifc2x3Base can be stored.
        ''' </summary>
        Public Property CurveFont As Ifc2x3Base
            Get
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurveStyleFontAndScaling_CurveFont))
            End Get
            Set(value As Ifc2x3Base)
                ' value.Row is read directly, so value must not be Nothing.
                Me.SetReferencedRow(Columns.IfcCurveStyleFontAndScaling_CurveFont, value.Row)
            End Set
        End Property


        ''' <summary>
        ''' The property is a nullable Double, so the setter accepts Nothing as well as a number.
        ''' </summary>
        Public Property CurveFontScaling As Double?
            Get
                Return Me.GetDoubleValue(Columns.IfcCurveStyleFontAndScaling_CurveFontScaling)
            End Get
            Set(value As Double?)
                Me.SetDoubleValueIfChanged(Columns.IfcCurveStyleFontAndScaling_CurveFontScaling, value)
            End Set
        End Property

    End Class
End Namespace
