Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRationalBSplineCurveWithKnots
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcBSplineCurveWithKnots

#Region " Constructors "

    ''' <summary>
    ''' Noncreational constructor, when existing data row is read.
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal row As Row)

        MyBase.New(row)

    End Sub
    ''' <summary> Creational constructor, adds new row </summary>
    ''' <remarks>           The dummy argument is needed to differentiate between the two constructors. </remarks>
    Public Sub New(ByVal model As Model)

        ' True picks the base's Boolean creational overload instead of reading a row. Visual Basic
        ' requires this call first.
        MyBase.New(True)

        ' The key must match the model's table name and name a table with a WeightsData column.
        SetTable(model.Tables.item("IfcRationalBSplineCurveWithKnots_TABLE"), False)

    End Sub

#End Region

    ''' <summary>
    ''' The weights live in one list column. This property does no checking of its own and hands the
    ''' whole list to SetDoubleValueList.
    ''' </summary>
    Public Property WeightsData As List(Of Double)
        Get
            Return GetDoubleValueList("WeightsData")
        End Get
        Set(value As List(Of Double))
            Me.SetDoubleValueList("WeightsData", value)
        End Set
    End Property

End Class
End Namespace
