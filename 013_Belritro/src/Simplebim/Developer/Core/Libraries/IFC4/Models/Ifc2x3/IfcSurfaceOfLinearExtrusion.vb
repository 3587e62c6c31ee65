Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceOfLinearExtrusion
    Inherits IfcSweptSurface

    ''' <summary>
    ''' Hands an existing row to the base wrapper, adding no data of its own.
    ''' </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table is looked up in the given model, so this wrapper is tied to that model's
        ' SurfaceOfLinearExtrusion table.
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceOfLinearExtrusion)
        Me.SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The getter and setter share the column name "ExtrudedDirection"; renaming only one would
    ''' make a written reference unreadable through this property.
    ''' </summary>
    Public Property ExtrudedDirection() As IfcDirection
        Get
            ' Gives Nothing when the referenced row is not an IfcDirection.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ExtrudedDirection")), IfcDirection)
        End Get
        Set(ByVal value As IfcDirection)
            ' Passing Nothing throws on value.Row.
            Me.SetReferencedRow("ExtrudedDirection", value.Row)
        End Set
    End Property

End Class
End Namespace
