' Declares two row wrappers, one for curtain-wall elements and one for curtain-wall types. Each is
' bound to its own model table when it is created from a Model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcCurtainWall
        Inherits IfcBuildingElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passes True to the base constructor instead of a row, then attaches this object to the
        ''' model's IfcCurtainWall table.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcCurtainWall)
            Me.SetTable(table, False)
        End Sub
    End Class

    Public Class IfcCurtainWallType
        Inherits IfcBuildingElementType


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcCurtainWallType)
            Me.SetTable(table, False)
        End Sub


        ''' <summary>
        ''' No validation happens in this property. The string goes straight to the column in both
        ''' directions.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(Columns.IfcCurtainWallType_PredefinedType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(Columns.IfcCurtainWallType_PredefinedType, value)
            End Set
        End Property
    End Class

End Namespace
