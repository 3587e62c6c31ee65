' Wraps a data-cube row as a C-shaped profile and exposes five nullable numeric dimensions, each
' mapped to a column of the same name. A wrapper either takes an existing row or is bound to the
' model's "IfcCShapeProfileDef" table. All reads and writes then go through the inherited measure
' helpers, so the column name strings are the only link between these properties and the table
' schema.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCShapeProfileDef

        Inherits IfcParameterizedProfileDef

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The base constructor runs first with True. The table is then looked up by this literal
        ''' key, which must match the model's table name exactly.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCShapeProfileDef")
            SetTable(table, False)
        End Sub

#End Region

#Region "properties"

        ''' <summary>
        ''' Nullable(Of Double) lets a dimension be Nothing, so callers must handle an absent value
        ''' rather than assume zero.
        ''' </summary>
        Public Property Depth As Nullable(Of Double)
            Get
                Return GetMeasureValue("Depth")
            End Get
            Set
                SetMeasureValueIfChanged("Depth", Value)
            End Set
        End Property

        Public Property Width As Nullable(Of Double)
            Get
                Return GetMeasureValue("Width")
            End Get
            Set
                SetMeasureValueIfChanged("Width", Value)
            End Set
        End Property

        Public Property WallThickness As Nullable(Of Double)
            Get
                Return GetMeasureValue("WallThickness")
            End Get
            Set
                SetMeasureValueIfChanged("WallThickness", Value)
            End Set
        End Property

        Public Property Girth As Nullable(Of Double)
            Get
                Return GetMeasureValue("Girth")
            End Get
            Set
                SetMeasureValueIfChanged("Girth", Value)
            End Set
        End Property

        Public Property InternalFilletRadius As Nullable(Of Double)
            Get
                Return GetMeasureValue("InternalFilletRadius")
            End Get
            Set
                SetMeasureValueIfChanged("InternalFilletRadius", Value)
            End Set
        End Property

#End Region

    End Class
End Namespace
