Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRampFlightType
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

        ' Passing True picks the base's creational Boolean overload rather than the row reader.
        ' Visual Basic requires it first.
        MyBase.New(True)

        ' The lookup key must match the table name in the model, and the table needs a
        ' PredefinedType column.
        SetTable(model.Tables.item("IfcRampFlightType_TABLE"), False)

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
