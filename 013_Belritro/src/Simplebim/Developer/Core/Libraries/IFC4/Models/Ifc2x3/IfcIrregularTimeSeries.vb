' Wraps an IfcIrregularTimeSeries row and adds one list property, Values. Values maps stored row
' references to IfcIrregularTimeSeriesValue wrappers and back. Instances come from an existing Row
' or from the model's table of that name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcIrregularTimeSeries
    Inherits IfcTimeSeries
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcIrregularTimeSeries")
        Me.SetTable(table, False)
    End Sub
    Public Property Values As List(Of IfcIrregularTimeSeriesValue)
        Get
            ' Each read returns a new list that skips rows not wrapping to
            ' IfcIrregularTimeSeriesValue. No stored rows gives an empty list.
            Dim entities As New List(Of IfcIrregularTimeSeriesValue)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("Values")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim entity As Ifc2x3Base = Factory.GetWrapper(row)
                    If entity IsNot Nothing AndAlso TypeOf entity Is IfcIrregularTimeSeriesValue Then
                        entities.Add(CType(entity, IfcIrregularTimeSeriesValue))
                    End If
                Next
            End If
            Return entities
        End Get
        Set(value As List(Of IfcIrregularTimeSeriesValue))
            ' The stored row list keeps the order of the given list; value must not be Nothing.
            Dim rows As New List(Of Row)
            For Each entity In value
                rows.Add(entity.Row)
            Next
            MyBase.SetReferencedRowList("Values", rows)
        End Set
    End Property
End Class
End Namespace
