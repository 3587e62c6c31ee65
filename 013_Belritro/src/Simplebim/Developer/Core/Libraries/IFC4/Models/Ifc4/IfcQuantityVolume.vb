Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcQuantityVolume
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

        ' Passing True selects the base's creational Boolean overload. The table can only be set
        ' after this call, because the base call must come first.
        MyBase.New(True)

        ' The lookup key must equal the model's table name, and the table needs the VolumeValue
        ' and Formula columns read below.
        SetTable(model.Tables.item("IfcQuantityVolume_TABLE"), False)

    End Sub

#End Region

    Public Property VolumeValue As Double?
        Get
            Return GetMeasureValue("VolumeValue")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("VolumeValue", value)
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
