Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRectangleProfileDef
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcParameterizedProfileDef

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
    Protected Sub New(ByVal dummy As Boolean)

        MyBase.New(dummy)

    End Sub
    ''' <summary> Creational constructor, adds new row </summary>
    ''' <remarks>           The dummy argument is needed to differentiate between the two constructors. </remarks>
    Public Sub New(ByVal model As Model)

        ' This public path is for a plain rectangle profile. True reaches the parent's Boolean
        ' overload, and this class's table is assigned afterwards.
        MyBase.New(True)

        ' The key must match the model's table name, and that table needs XDim and YDim columns.
        SetTable(model.Tables.item("IfcRectangleProfileDef_TABLE"), False)

    End Sub

#End Region

    Public Property XDim As Double?
        Get
            Return GetMeasureValue("XDim")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("XDim", value)
        End Set
    End Property
    Public Property YDim As Double?
        Get
            Return GetMeasureValue("YDim")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("YDim", value)
        End Set
    End Property

End Class
End Namespace
