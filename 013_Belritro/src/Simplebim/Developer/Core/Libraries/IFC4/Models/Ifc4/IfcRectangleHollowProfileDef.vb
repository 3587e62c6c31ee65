Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRectangleHollowProfileDef
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcRectangleProfileDef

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

        ' True resolves to the protected Boolean overload of IfcRectangleProfileDef, not its Model
        ' overload. That means the parent never sets a table, and the table set below is the only
        ' one assigned.
        MyBase.New(True)

        ' This table must hold the inherited XDim and YDim columns as well as the three columns
        ' below, because every property reads from this one table.
        SetTable(model.Tables.item("IfcRectangleHollowProfileDef_TABLE"), False)

    End Sub

#End Region

    Public Property WallThickness As Double?
        Get
            Return GetMeasureValue("WallThickness")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("WallThickness", value)
        End Set
    End Property
    Public Property InnerFilletRadius As Double?
        Get
            Return GetMeasureValue("InnerFilletRadius")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("InnerFilletRadius", value)
        End Set
    End Property
    Public Property OuterFilletRadius As Double?
        Get
            Return GetMeasureValue("OuterFilletRadius")
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged("OuterFilletRadius", value)
        End Set
    End Property

End Class
End Namespace
