Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRamp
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

        ' True resolves to the base's Boolean creational overload, not the row reader. Visual
        ' Basic requires this call first.
        MyBase.New(True)

        ' The key must match the model's table name, and that table must hold the PredefinedType
        ' column used below.
        SetTable(model.Tables.item("IfcRamp_TABLE"), False)

    End Sub

#End Region

    ''' <summary>
    ''' This property does no checking of its own. Any string, including Nothing, goes straight to
    ''' the setter helper.
    ''' </summary>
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
