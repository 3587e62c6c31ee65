Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRectangularPyramid
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcCsgPrimitive3D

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
        ' requires this call before any other statement.
        MyBase.New(True)

        ' The key must match the model's table name exactly. That table must hold the XLength,
        ' YLength and Height columns.
        SetTable(model.Tables.item("IfcRectangularPyramid_TABLE"), False)

    End Sub

#End Region

    ''' <summary>
    ''' Each dimension reads and writes its own nullable column. None of these three properties
    ''' depends on or adjusts another.
    ''' </summary>
    Public Property XLength As Double?
        Get
            Return GetMeasureValue("XLength")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("XLength", value)
        End Set
    End Property
    Public Property YLength As Double?
        Get
            Return GetMeasureValue("YLength")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("YLength", value)
        End Set
    End Property
    Public Property Height As Double?
        Get
            Return GetMeasureValue("Height")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("Height", value)
        End Set
    End Property

End Class
End Namespace
