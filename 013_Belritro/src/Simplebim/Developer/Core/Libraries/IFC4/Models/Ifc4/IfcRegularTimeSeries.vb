' Wraps a data-cube row for a regular time series and adds a time step and a list of time series
' values to the fields it inherits. Values rebuilds a typed list from the referenced rows on each
' read. On write, it stores the rows of the given list in order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcRegularTimeSeries
	Inherits IfcTimeSeries

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)

            'do not set any special properties to the model
            Dim table As Table = model.Tables(ifcEntityName)
            SetTable(table, False)
    End Sub

	Public Property TimeStep As Nullable(Of Double)
        Get
            ' TimeStep is read and written through the measure helpers, not the plain double
            ' helpers used for the surface bounds in this namespace.
            Return GetMeasureValue(ifcregulartimeseries_timestep)
        End Get
        Set(ByVal value As Nullable(Of Double))
            SetMeasureValueIfChanged(ifcregulartimeseries_timestep, value)
        End Set
    End Property

	Public Property Values As List(Of IfcTimeSeriesValue)
        Get

            Dim list As List(Of IfcTimeSeriesValue) = New List(Of IfcTimeSeriesValue)

            Dim dataCubeRows = GetReferencedRowList(ifcregulartimeseries_values)
            ' A Nothing or empty reference list gives an empty list. Rows that do not wrap to
            ' IfcTimeSeriesValue are dropped, so two matching rows out of three give two items.
            If dataCubeRows IsNot Nothing AndAlso dataCubeRows.Count > 0 Then

                For Each row As Row In dataCubeRows
                    Dim wrapper As Ifc4Base = Factory.GetWrapper(row)

                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcTimeSeriesValue Then
                        list.Add(CType(wrapper, IfcTimeSeriesValue))
                    End If
                Next
            End If

            Return list

        End Get

        Set(ByVal value As List(Of IfcTimeSeriesValue))

            ' The whole stored list is replaced. Every item must be non-Nothing because each
            ' item's Row is read.
            Dim rowList As List(Of Row) = New List(Of Row)

            For Each ifcItem In value
                rowList.Add(ifcItem.Row)
            Next

            SetReferencedRowList(ifcregulartimeseries_values, rowList)

        End Set
    End Property

End Class
End Namespace
