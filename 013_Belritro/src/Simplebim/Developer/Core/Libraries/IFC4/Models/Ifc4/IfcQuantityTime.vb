Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcQuantityTime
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

        ' True picks the base's Boolean creational overload instead of the row reader. Visual
        ' Basic requires this call before any other statement.
        MyBase.New(True)

        ' The key must match the table name in the model, and that table must hold the TimeValue
        ' and Formula columns used below.
        SetTable(model.Tables.item("IfcQuantityTime_TABLE"), False)

    End Sub

#End Region

    Public Property TimeValue As Double?
        Get
            Return GetMeasureValue("TimeValue")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("TimeValue", value)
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
