Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRampType
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcBuildingElementType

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

        ' True resolves to the base's Boolean creational overload, not the row reader. The table
        ' is assigned only after this call.
        MyBase.New(True)

        ' The key must equal the model's table name exactly, and that table must carry a
        ' PredefinedType column.
        SetTable(model.Tables.item("IfcRampType_TABLE"), False)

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
