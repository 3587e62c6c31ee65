' Wraps a row as a point placed by a parameter on a curve, pairing a BasisCurve reference with a
' nullable PointParameter. The curve reference resolves through Factory.GetWrapper and is filtered
' by type, while the parameter is read and written as a double through its property definition.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPointOnCurve
        Inherits IfcPoint

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPointOnCurve </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPointOnCurve.DefaultTableName)
            SetTable(table, False)
        End Sub

        Public Property BasisCurve As IfcCurve
            Get
                ' A missing reference and a wrapper that is not an IfcCurve both give Nothing.
                Dim w = Factory.GetWrapper(GetReferencedRow(IfcPointOnCurve.PropDefBasisCurve))
                If w IsNot Nothing AndAlso TypeOf w Is IfcCurve Then Return CType(w, IfcCurve)
                Return Nothing
            End Get
            Set(value As IfcCurve)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPointOnCurve.PropDefBasisCurve, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' The value is nullable, so callers must handle Nothing from the getter.
        ''' </summary>
        Public Property PointParameter As Double?
            Get
                Return GetDoubleValue(IfcPointOnCurve.PropDefPointParameter)
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(IfcPointOnCurve.PropDefPointParameter, value)
            End Set
        End Property

    End Class
End Namespace
