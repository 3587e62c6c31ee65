' Wraps a row as a point placed on a surface by two parameters, U and V, together with a
' BasisSurface reference. The surface reference resolves through Factory.GetWrapper and is
' filtered by type. Both parameters are nullable doubles, each stored under its own property
' definition.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPointOnSurface
        Inherits IfcPoint

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPointOnSurface </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPointOnSurface.DefaultTableName)
            SetTable(table, False)
        End Sub

        Public Property BasisSurface As IfcSurface
            Get
                ' A missing reference and a wrapper that is not an IfcSurface both give Nothing.
                Dim w = Factory.GetWrapper(GetReferencedRow(IfcPointOnSurface.PropDefBasisSurface))
                If w IsNot Nothing AndAlso TypeOf w Is IfcSurface Then Return CType(w, IfcSurface)
                Return Nothing
            End Get
            Set(value As IfcSurface)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPointOnSurface.PropDefBasisSurface, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' The value is nullable, so callers must handle Nothing. U and V are independent, and
        ''' setting one leaves the other untouched.
        ''' </summary>
        Public Property PointParameterU As Double?
            Get
                Return GetDoubleValue(IfcPointOnSurface.PropDefPointParameterU)
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(IfcPointOnSurface.PropDefPointParameterU, value)
            End Set
        End Property

        Public Property PointParameterV As Double?
            Get
                Return GetDoubleValue(IfcPointOnSurface.PropDefPointParameterV)
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(IfcPointOnSurface.PropDefPointParameterV, value)
            End Set
        End Property

    End Class
End Namespace
