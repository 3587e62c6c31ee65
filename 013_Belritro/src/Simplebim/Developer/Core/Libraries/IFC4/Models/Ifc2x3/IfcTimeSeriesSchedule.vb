' Wraps a time series schedule row on top of IfcControl and adds a list of applicable dates, a
' schedule type string and a single time series reference. References are stored as rows: reads
' wrap them through Factory.GetWrapper, and writes take each wrapper's Row. The model constructor
' runs the Boolean base constructor first, then picks the table from the model and binds it.
Option Explicit On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTimeSeriesSchedule
    ''' </summary>
    Public Class IfcTimeSeriesSchedule
        Inherits IfcControl

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' The Boolean overload of IfcControl is chosen so that no row binding happens before
            ' SetTable below.
            MyBase.New(True)
            ' The ObjectType enum is qualified with the Ifc2x3 namespace here, so the table index
            ' comes from the Ifc2x3 enum.
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(Ifc2x3.ObjectType.IfcTimeSeriesSchedule))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTimeSeriesSchedule.ApplicableDates
        ''' </summary>
        Public Property ApplicableDates As List(Of Ifc2x3Base)
            Get
                Dim result As New List(Of Ifc2x3Base)
                Dim rows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList(CInt(IfcTimeSeriesScheduleAttribute.ApplicableDates))
                If Not (rows Is Nothing) AndAlso rows.Count > 0 Then
                    For Each row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        ' Any non-Nothing wrapper passes, since it is already an Ifc2x3Base. With
                        ' rows A, B and C, where B gives Nothing, the result is A then C, in the
                        ' order GetReferencedRowList returns them.
                        If Not (wrapper Is Nothing) AndAlso TypeOf (wrapper) Is Ifc2x3Base Then
                            result.Add(wrapper)
                        End If
                    Next row
                End If
                Return result
            End Get
            Set(value As List(Of Ifc2x3Base))
                ' Each item contributes its Row in list order, and the stored list is replaced as
                ' a whole. Neither value nor any of its items may be Nothing.
                Dim rows As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
                For Each item As Ifc2x3Base In value
                    rows.Add(item.Row)
                Next
                SetReferencedRowList(CInt(IfcTimeSeriesScheduleAttribute.ApplicableDates), rows)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeriesSchedule.TimeSeriesScheduleType
        ''' </summary>
        Public Property TimeSeriesScheduleType As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesScheduleAttribute.TimeSeriesScheduleType))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTimeSeriesScheduleAttribute.TimeSeriesScheduleType), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeriesSchedule.TimeSeries
        ''' </summary>
        Public Property TimeSeries As IfcTimeSeries
            Get
                Dim result As IfcTimeSeries = Nothing
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(CInt(IfcTimeSeriesScheduleAttribute.TimeSeries)))
                ' Returns Nothing if no wrapper comes back or the wrapper is not an IfcTimeSeries,
                ' instead of raising an invalid cast.
                If Not (wrapper Is Nothing) AndAlso TypeOf (wrapper) Is IfcTimeSeries Then
                    result = CType(wrapper, IfcTimeSeries)
                End If
                Return result
            End Get
            Set(value As IfcTimeSeries)
                ' Needs a non-Nothing value, because the stored reference is its Row.
                SetReferencedRow(CInt(IfcTimeSeriesScheduleAttribute.TimeSeries), value.Row)
            End Set
        End Property


    End Class


End Namespace
