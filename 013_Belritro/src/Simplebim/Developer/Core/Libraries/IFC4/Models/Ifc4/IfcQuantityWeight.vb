Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcQuantityWeight
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcPhysicalSimpleQuantity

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

        ' True resolves to the base's Boolean creational overload, not the row reader. Visual
        ' Basic requires this call to come first.
        MyBase.New(True)

        ' The key must match the model's table name exactly, and that table must carry WeightValue
        ' and Formula columns.
        SetTable(model.Tables.item("IfcQuantityWeight_TABLE"), False)

    End Sub

#End Region

    Public Property WeightValue As Double?
        Get
            Return GetMeasureValue("WeightValue")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("WeightValue", value)
        End Set
    End Property
    Public Property Formula As String
        Get
            Return GetStringValue("Formula")
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged("Formula", value)
        End Set
    End Property

End Class
End Namespace
