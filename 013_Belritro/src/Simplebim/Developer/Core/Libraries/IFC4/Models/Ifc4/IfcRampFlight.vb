Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRampFlight
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcBuildingElement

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

        ' True selects the base's Boolean creational overload instead of reading a row. This call
        ' must precede every other statement.
        MyBase.New(True)

        ' The key must equal the model's table name exactly, and that table must have a
        ' PredefinedType column.
        SetTable(model.Tables.item("IfcRampFlight_TABLE"), False)

    End Sub

#End Region

    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

End Class
End Namespace
