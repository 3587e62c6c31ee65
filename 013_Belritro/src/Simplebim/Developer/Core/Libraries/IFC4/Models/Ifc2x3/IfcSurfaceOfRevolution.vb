Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceOfRevolution
    Inherits IfcSweptSurface

    ''' <summary>
    ''' Hands an existing row to the base wrapper without reading or changing it.
    ''' </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table comes from the model passed in, so this wrapper is tied to that model's
        ' SurfaceOfRevolution table.
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceOfRevolution)
        Me.SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The getter and setter share the column name "AxisPosition"; if only one were renamed, a
    ''' reference set here would not be read back.
    ''' </summary>
    Public Property AxisPosition() As IfcAxis1Placement
        Get
            ' Gives Nothing when the referenced row is not an IfcAxis1Placement.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("AxisPosition")), IfcAxis1Placement)
        End Get
        Set(ByVal value As IfcAxis1Placement)
            ' Passing Nothing throws on value.Row.
            Me.SetReferencedRow("AxisPosition", value.Row)
        End Set
    End Property

End Class
End Namespace
