' Wraps an Ifc4IrregularTimeSeries row whose only own property is the list of time series value
' rows. Reading converts each stored row to an IfcIrregularTimeSeriesValue wrapper. Writing
' collects the Row of each wrapper and stores the whole list in one call.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcIrregularTimeSeries
    Inherits IfcTimeSeries
#Region "Constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4IrregularTimeSeries"), False)
    End Sub
#End Region

#Region "Public Properties"
    Public Property Values() As List(Of IfcIrregularTimeSeriesValue)
        Get
            Dim list = New List(Of IfcIrregularTimeSeriesValue)()
            Dim rows As List(Of Row) = GetReferencedRowList("Values_IrregularTimeSeries_Values")

            If rows IsNot Nothing AndAlso rows.Count > 0 Then

                For Each row As Row In rows
                    ' TryCast drops rows that do not wrap as IfcIrregularTimeSeriesValue. A
                    ' Nothing or empty row list returns an empty list, never Nothing.
                    Dim wrapper = TryCast(Factory.GetWrapper(row), IfcIrregularTimeSeriesValue)

                    If wrapper IsNot Nothing Then
                        list.Add(wrapper)
                    End If
                Next
            End If

            Return list
        End Get
        Set
            Dim list = New List(Of Row)()

            For Each e As IfcIrregularTimeSeriesValue In Value

                list.Add(e.Row)
            Next

            Me.SetReferencedRowList("Values_IrregularTimeSeries_Values", list)
        End Set
    End Property

#End Region

End Class
End Namespace
