Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Linear dimensions represent distance measures between two points. Various alignments can be specified, which give rise to horizontal, vertical, aligned, rotated, and offset linear dimensions.
    '''A linear dimension represents a distance measurement along a linear direction. This distance is indicated by projecting it from the extremities of the line (or curve) to which it is applied.
    ''' </summary>
    Public Class IfcLinearDimension
        Inherits IfcDimensionCurveDirectedCallout

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This class adds no properties. All values come from IfcDimensionCurveDirectedCallout,
        ''' and it differs only in binding the linear dimension table.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LinearDimensionTable)
            SetTable(table, False)
        End Sub

    End Class

End Namespace
