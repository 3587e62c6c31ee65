Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRationalBSplineSurfaceWithKnots
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcBSplineSurfaceWithKnots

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

        ' True selects the base's creational Boolean overload rather than the row reader. This
        ' call must come first.
        MyBase.New(True)

        ' The lookup key must equal the table name in the model, and that table needs a
        ' WeightsData column.
        SetTable(model.Tables.item("IfcRationalBSplineSurfaceWithKnots_TABLE"), False)

    End Sub

#End Region

    ''' <summary>
    ''' The weights are read and written as one whole list. The setter uses SetDoubleValueList, not
    ''' one of the IfChanged helpers used by scalar properties.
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
